using System.Text.RegularExpressions;
using ConfigManager;

namespace lorbetec
{
    /// <summary>
    /// Reads and replaces the document type declaration of a page, and the default document type
    /// of a help project's options file.
    /// </summary>
    public static class DocTypeClassifier
    {
        private static readonly Regex DocTypeDeclaration = new Regex(@"<!DOCTYPE[^>]*>", RegexOptions.IgnoreCase);

        /// <summary>
        /// The page's doctype declaration as written, or "" when it has none.
        /// </summary>
        public static string GetDocTypeString(string html)
        {
            if (html == null) return string.Empty;
            Match m = DocTypeDeclaration.Match(html);
            return m.Success ? m.Value : string.Empty;
        }

        /// <summary>
        /// Replaces the page's doctype declaration with docType, or puts it in front (after an XML
        /// declaration) when the page has none. An empty docType removes the declaration and the
        /// line break after it.
        /// </summary>
        public static void SetDocType(ref string html, string docType)
        {
            if (html == null) return;
            if (docType == null) docType = string.Empty;
            Match m = DocTypeDeclaration.Match(html);
            if (m.Success)
            {
                int end = m.Index + m.Length;
                if (docType.Length == 0)
                {
                    if (end < html.Length && html[end] == '\r') end++;
                    if (end < html.Length && html[end] == '\n') end++;
                }
                html = html.Substring(0, m.Index) + docType + html.Substring(end);
            }
            else if (docType.Length > 0)
            {
                Match xml = Regex.Match(html, @"^\s*<\?xml[^>]*\?>\r?\n?");
                html = html.Substring(0, xml.Length) + docType + "\r\n" + html.Substring(xml.Length);
            }
        }

        /// <summary>
        /// The default document type ("strict", "loose", ...) in the options file of a help project.
        /// </summary>
        public static string GetDocTypeFromConfig(string hprojFile)
        {
            return Options.Open(hprojFile).DocTypeConfig.DefaultDocType;
        }

        /// <summary>
        /// Whether new pages of a help project are XHTML, from its options file.
        /// </summary>
        public static bool GetUseXhtmlFromConfig(string hprojFile)
        {
            return Options.Open(hprojFile).DocTypeConfig.DefaultUseXhtml;
        }
    }
}
