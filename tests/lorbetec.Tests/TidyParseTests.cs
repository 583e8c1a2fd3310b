/*
 * Runs TidyParse.Parse on HTML strings and checks how the doctype is chosen. With no original
 * doctype, the given level yields XHTML 1.0. An original doctype is kept and decides whether the
 * output is HTML or XHTML, and an empty one removes the doctype.
 */
using System.Xml;
using Xunit;

namespace lorbetec.Tests
{
    public class TidyParseTests
    {
        private const string Html401Strict = "<!DOCTYPE html PUBLIC \"-//W3C//DTD HTML 4.01//EN\" \"http://www.w3.org/TR/html4/strict.dtd\">";

        [Fact]
        public void DefaultsGiveWellFormedXhtmlWithTheStrictDoctype()
        {
            string html = "<P class=x>Fish & chips<br><IMG src=a.gif><p>two";
            TidyParse.Parse(ref html, null, "strict", true);

            Assert.StartsWith("<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.0 Strict//EN\"", html);
            Assert.Contains("<html xmlns=\"http://www.w3.org/1999/xhtml\">", html);
            Assert.Contains("<br />", html);
            // A null resolver keeps the parser from fetching the DTD, and the doctype is cut off
            // before loading.
            XmlDocument xml = new XmlDocument { XmlResolver = null };
            xml.LoadXml(html.Substring(html.IndexOf("<html")));
            // The bare ampersand was escaped, so the XML reads it back as plain text.
            Assert.Equal("Fish & chips", xml.DocumentElement["body"]["p"].FirstChild.Value);
        }

        [Fact]
        public void OriginalDoctypeIsKeptAndDecidesHtml()
        {
            string html = Html401Strict + "\r\n<html><body><p>a<br>b</p></body></html>";
            TidyParse.Parse(ref html, DocTypeClassifier.GetDocTypeString(html), "loose", true);

            Assert.StartsWith(Html401Strict + "\r\n<html>", html);
            // HTML 4.01 keeps <br> unclosed, even though the level passed is "loose".
            Assert.Contains("<br>", html);
            Assert.DoesNotContain("xhtml", html);

            string xhtmlStrict = "<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.0 Strict//EN\">";
            html = xhtmlStrict + "\r\n<html><body><p>a<br>b</p></body></html>";
            // With an XHTML doctype, <br /> appears even when the last argument is false.
            TidyParse.Parse(ref html, DocTypeClassifier.GetDocTypeString(html), "loose", false);
            Assert.StartsWith(xhtmlStrict, html);
            Assert.Contains("<br />", html);
        }

        [Fact]
        public void EmptyOriginalDoctypeRemovesIt()
        {
            string html = Html401Strict + "<p>a</p>";
            TidyParse.Parse(ref html, string.Empty, "strict", false);

            Assert.StartsWith("<html>", html);
            Assert.Contains("<p>a</p>", html);
        }
    }
}
