// Stand-in for TidyNet: writes an HtmlAgilityPack tree as well-formed HTML or XHTML, with CRLF line
// ends, block elements on lines of their own and text wrapped at the wrap column.
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using HtmlAgilityPack;

namespace TidyNet
{
    internal class HtmlWriter
    {
        private static readonly HashSet<string> Empty = new HashSet<string>
        {
            "area", "base", "basefont", "br", "col", "embed", "frame", "hr", "img", "input", "isindex",
            "link", "meta", "param", "source", "track", "wbr"
        };
        private static readonly HashSet<string> Block = new HashSet<string>
        {
            "html", "head", "body", "title", "meta", "link", "base", "style", "script", "noscript",
            "p", "div", "h1", "h2", "h3", "h4", "h5", "h6", "ul", "ol", "li", "dl", "dt", "dd", "pre",
            "blockquote", "address", "center", "hr", "table", "caption", "thead", "tbody", "tfoot",
            "tr", "td", "th", "col", "colgroup", "form", "fieldset", "legend", "frameset", "frame",
            "noframes", "map", "area", "object", "param", "select", "option", "optgroup", "menu", "dir"
        };
        private static readonly HashSet<string> BareAttributes = new HashSet<string>
        {
            "checked", "compact", "declare", "defer", "disabled", "ismap", "multiple", "nohref",
            "noresize", "noshade", "nowrap", "readonly", "selected"
        };
        private static readonly Regex BareAmpersand = new Regex("&(?!(#[0-9]+|#[xX][0-9a-fA-F]+|[A-Za-z][A-Za-z0-9]*);)");
        private static readonly Regex WhiteSpace = new Regex(@"\s+");

        private readonly TidyOptions _options;
        private readonly StringBuilder _sb = new StringBuilder();
        private int _column;

        public HtmlWriter(TidyOptions options)
        {
            _options = options;
        }

        public override string ToString()
        {
            return _sb.ToString();
        }

        public void Append(string s)
        {
            _sb.Append(s);
            int nl = s.LastIndexOf('\n');
            _column = nl < 0 ? _column + s.Length : s.Length - nl - 1;
        }

        /// <summary>Ends the current line (dropping its trailing blanks) unless it is empty.</summary>
        public void NewLine()
        {
            int end = _sb.Length;
            while (end > 0 && _sb[end - 1] == ' ') end--;
            _sb.Length = end;
            if (_sb.Length > 0 && _sb[_sb.Length - 1] != '\n')
                _sb.Append("\r\n");
            _column = 0;
        }

        public void WriteNode(HtmlNode node, bool pre)
        {
            switch (node.NodeType)
            {
                case HtmlNodeType.Comment:
                    Append(((HtmlCommentNode)node).Comment);
                    if (node.ParentNode == null || node.ParentNode.NodeType == HtmlNodeType.Document) NewLine();
                    break;
                case HtmlNodeType.Text:
                    string text = Escape(((HtmlTextNode)node).Text);
                    if (pre)
                        Append(Regex.Replace(text, "\r?\n", "\r\n"));
                    else
                        WriteWrapped(WhiteSpace.Replace(text, " "));
                    break;
                case HtmlNodeType.Element:
                    WriteElement(node, pre);
                    break;
            }
        }

        private void WriteElement(HtmlNode e, bool pre)
        {
            string name = e.Name.ToLowerInvariant();
            bool block = Block.Contains(name) && !pre;
            if (name == "body" && _options.InsertDividingLine)
            {
                NewLine();
                _sb.Append("\r\n");
            }
            if (block) NewLine();
            Append("<" + name);
            HashSet<string> written = new HashSet<string>();
            foreach (HtmlAttribute a in e.Attributes)
            {
                string an = a.Name.ToLowerInvariant();
                if (!written.Add(an)) continue;
                string value = a.Value ?? string.Empty;
                if (value.Length == 0 && BareAttributes.Contains(an))
                {
                    Append(_options.Xhtml ? " " + an + "=\"" + an + "\"" : " " + an);
                    continue;
                }
                if (!_options.LiteralAttribs) value = WhiteSpace.Replace(value, " ").Trim();
                Append(" " + an + "=\"" + Escape(value).Replace("\"", "&quot;") + "\"");
            }
            if (Empty.Contains(name))
            {
                Append(_options.Xhtml ? " />" : ">");
                if (block || name == "br") NewLine();
                return;
            }
            Append(">");

            if (name == "script" || name == "style")
            {
                string content = e.InnerHtml.Trim('\r', '\n');
                if (content.Trim().Length > 0)
                {
                    NewLine();
                    bool wrap = _options.Xhtml && (content.Contains("<") || content.Contains("&"));
                    if (wrap) Append(name == "script" ? "//<![CDATA[\r\n" : "/*<![CDATA[*/\r\n");
                    Append(Regex.Replace(content, "\r?\n", "\r\n"));
                    NewLine();
                    if (wrap) { Append(name == "script" ? "//]]>" : "/*]]>*/"); NewLine(); }
                }
            }
            else
            {
                bool childPre = pre || name == "pre" || name == "textarea";
                bool blockChildren = false;
                foreach (HtmlNode child in e.ChildNodes)
                {
                    if (child.NodeType == HtmlNodeType.Element && Block.Contains(child.Name.ToLowerInvariant())) blockChildren = true;
                    WriteNode(child, childPre);
                }
                if (blockChildren && !childPre) NewLine();
            }
            Append("</" + name + ">");
            if (block) NewLine();
        }

        /// <summary>Writes text whose blanks are single spaces, breaking lines at the wrap column.</summary>
        private void WriteWrapped(string text)
        {
            bool pendingSpace = false;
            int i = 0;
            while (i < text.Length)
            {
                if (text[i] == ' ')
                {
                    if (_column > 0) pendingSpace = true;
                    i++;
                    continue;
                }
                int end = text.IndexOf(' ', i);
                if (end < 0) end = text.Length;
                string word = text.Substring(i, end - i);
                if (pendingSpace)
                {
                    if (_options.WrapLen > 0 && _column + 1 + word.Length > _options.WrapLen)
                        NewLine();
                    else
                        Append(" ");
                    pendingSpace = false;
                }
                Append(word);
                i = end;
            }
            if (pendingSpace) Append(" ");
        }

        /// <summary>Escapes what would break well-formedness: a bare ampersand and a less-than sign.</summary>
        private static string Escape(string s)
        {
            return BareAmpersand.Replace(s, "&amp;").Replace("<", "&lt;");
        }
    }
}
