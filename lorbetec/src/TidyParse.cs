/*
 * Cleans an HTML string in place by running it through TidyNet, then puts the page's own doctype
 * declaration back. The doctype mode and XHTML flag come from the caller's defaults, unless the
 * original doctype string is non-empty, in which case its wording decides both. The text is
 * encoded as UTF-8 into one memory stream, tidied into a second stream and decoded back into the
 * ref parameter. Afterwards the doctype that Tidy wrote is swapped for the original one.
 */
using System;
using System.Text;
using TidyNet;
using System.IO;
using System.Text.RegularExpressions;

namespace lorbetec
{
    public class TidyParse
    {
        public static void Parse(ref string htmlSource, string originalDocTypeString, string defaultDocType, bool defaultUseXhtml)
        {
            DocType dtype = DocType.Strict;
            // A name that matches none of these cases leaves the Strict value set above, and
            // matching ignores case.
            switch (defaultDocType.ToLower())
            {
                case "strict":
                    dtype = DocType.Strict;
                    break;
                case "loose":
                    dtype = DocType.Loose;
                    break;
                case "omit":
                    dtype = DocType.Omit;
                    break;
                case "auto":
                    dtype = DocType.Auto;
                    break;
                case "user":
                    dtype = DocType.User;
                    break;
            }
            bool useXhtml = defaultUseXhtml;
            // A known original doctype overrides both defaults. These checks are
            // case-insensitive.
            if (originalDocTypeString != null && originalDocTypeString.Length > 0)
            {
                useXhtml = originalDocTypeString.IndexOf("xhtml", StringComparison.OrdinalIgnoreCase) >= 0;
                // Strict is tested before transitional, and any other original doctype maps to
                // User; for example "-//W3C//DTD XHTML 1.0 Transitional//EN" gives XHTML output
                // with Loose.
                if (originalDocTypeString.IndexOf("strict", StringComparison.OrdinalIgnoreCase) >= 0)
                    dtype = DocType.Strict;
                else if (originalDocTypeString.IndexOf("transitional", StringComparison.OrdinalIgnoreCase) >= 0)
                    dtype = DocType.Loose;
                else
                    dtype = DocType.User;
            }
            Tidy tidy = new Tidy();
            TidyMessageCollection tmc = new TidyMessageCollection();
            MemoryStream msInput = new MemoryStream();
            MemoryStream msOutput = new MemoryStream();
            tidy.Options.DocType = dtype;
            tidy.Options.Xhtml = useXhtml;
            tidy.Options.WrapLen = 80;
            tidy.Options.InsertDividingLine = false;
            tidy.Options.CharEncoding = CharEncoding.UTF8;
            tidy.Options.TidyMark = false;
            tidy.Options.LiteralAttribs = true;
            tidy.Options.Word2000 = true;
            byte[] processHtml = Encoding.UTF8.GetBytes(htmlSource);
            msInput.Write(processHtml, 0, processHtml.Length); msInput.Position = 0;
            tidy.Parse(msInput, msOutput, tmc);
            // When Tidy writes nothing, the input is left as it was instead of becoming an empty
            // string.
            if (msOutput.Capacity > 0)
                htmlSource = Encoding.UTF8.GetString(msOutput.ToArray());
            // Removes an MSHTML generator meta tag together with its trailing CRLF.
            htmlSource = Regex.Replace(htmlSource, "<meta name=\"GENERATOR\" content=\"MSHTML .*?/>\r\n", "", RegexOptions.IgnoreCase);
            // A null original keeps Tidy's doctype; an empty one deletes Tidy's doctype line with
            // its CRLF; a non-empty one replaces it, or is prepended when Tidy wrote none.
            if (originalDocTypeString != null)
            {
                string newDocTypeString = DocTypeClassifier.GetDocTypeString(htmlSource);
                if (newDocTypeString.Length > 0)
                {
                    if (originalDocTypeString.Length > 0)
                        htmlSource = Regex.Replace(htmlSource, newDocTypeString, originalDocTypeString, RegexOptions.IgnoreCase);
                    else
                        htmlSource = Regex.Replace(htmlSource, newDocTypeString + "\r\n", originalDocTypeString, RegexOptions.IgnoreCase);
                }
                else
                {
                    if (originalDocTypeString.Length > 0)
                    {
                        htmlSource = originalDocTypeString + "\r\n" + htmlSource;
                    }
                }
            }
        }
    }
}
