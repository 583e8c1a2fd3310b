/*
 * Checks that DocTypeClassifier reads the doctype at the top of a page, adds one followed by CRLF,
 * replaces an existing one, and removes it together with its line break when given an empty
 * string.
 */
using Xunit;

namespace lorbetec.Tests
{
    public class DocTypeClassifierTests
    {
        private const string Loose = "<!DOCTYPE HTML PUBLIC \"-//W3C//DTD HTML 4.01 Transitional//EN\">";

        [Fact]
        public void GetsSetsAndRemovesTheDoctype()
        {
            string html = "<html><body></body></html>";
            Assert.Equal(string.Empty, DocTypeClassifier.GetDocTypeString(html));

            DocTypeClassifier.SetDocType(ref html, Loose);
            Assert.Equal(Loose + "\r\n<html><body></body></html>", html);
            Assert.Equal(Loose, DocTypeClassifier.GetDocTypeString(html));

            DocTypeClassifier.SetDocType(ref html, "<!DOCTYPE html>");
            Assert.Equal("<!DOCTYPE html>\r\n<html><body></body></html>", html);

            DocTypeClassifier.SetDocType(ref html, string.Empty);
            Assert.Equal("<html><body></body></html>", html);
        }
    }
}
