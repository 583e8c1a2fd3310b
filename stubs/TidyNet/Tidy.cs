// Stand-in for TidyNet: Tidy reads an HTML page, has HtmlAgilityPack parse it, mends the document
// structure (html, head, title, body) and writes it back well-formed: every element closed, names
// in lower case, attribute values quoted, the doctype the options ask for, XHTML when Xhtml is set.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using HtmlAgilityPack;

namespace TidyNet
{
    public class Tidy
    {
        private const string HtmlStrict = "<!DOCTYPE html PUBLIC \"-//W3C//DTD HTML 4.01//EN\" \"http://www.w3.org/TR/html4/strict.dtd\">";
        private const string HtmlLoose = "<!DOCTYPE html PUBLIC \"-//W3C//DTD HTML 4.01 Transitional//EN\" \"http://www.w3.org/TR/html4/loose.dtd\">";
        private const string XhtmlStrict = "<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.0 Strict//EN\" \"http://www.w3.org/TR/xhtml1/DTD/xhtml1-strict.dtd\">";
        private const string XhtmlLoose = "<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.0 Transitional//EN\" \"http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd\">";

        private static readonly HashSet<string> HeadElements = new HashSet<string> { "title", "meta", "link", "base", "style", "isindex" };

        private readonly TidyOptions _options = new TidyOptions();

        public TidyOptions Options
        {
            get { return _options; }
        }

        /// <summary>
        /// Reads the page from input and writes the tidied page to output (no byte order mark).
        /// What the parser found wrong is added to messages.
        /// </summary>
        public void Parse(Stream input, Stream output, TidyMessageCollection messages)
        {
            string source;
            using (StreamReader reader = new StreamReader(input, new UTF8Encoding(false), true, 4096, true))
                source = reader.ReadToEnd();

            HtmlDocument doc = new HtmlDocument();
            doc.OptionFixNestedTags = true;
            doc.OptionAutoCloseOnEnd = true;
            doc.LoadHtml(source);
            if (messages != null)
            {
                // Only the parse errors that HtmlAgilityPack records are reported here, each as a
                // plain warning line. Tidy also reports the repairs it makes itself, such as a
                // missing doctype or an inserted title element, and none of those are added in
                // this stub.
                foreach (HtmlParseError error in doc.ParseErrors)
                    messages.Add(string.Format("line {0} column {1} - Warning: {2}", error.Line, error.LinePosition, error.Reason));
            }

            string inputDocType = null;
            string xmlDeclaration = null;
            foreach (HtmlNode node in new List<HtmlNode>(doc.DocumentNode.ChildNodes))
            {
                if (node.NodeType != HtmlNodeType.Comment) continue;
                string comment = ((HtmlCommentNode)node).Comment.Trim();
                if (comment.StartsWith("<!DOCTYPE", StringComparison.OrdinalIgnoreCase))
                {
                    if (inputDocType == null) inputDocType = comment;
                    node.Remove();
                }
                else if (comment.StartsWith("<?xml ", StringComparison.Ordinal))
                {
                    // The XML declaration stays, in front, for XHTML only.
                    if (xmlDeclaration == null) xmlDeclaration = comment;
                    node.Remove();
                }
            }

            if (_options.Word2000) CleanWord(doc.DocumentNode);
            HtmlNode html = MendStructure(doc);
            if (_options.Xhtml && html.Attributes["xmlns"] == null)
                html.Attributes.Add("xmlns", "http://www.w3.org/1999/xhtml");
            if (_options.TidyMark)
            {
                HtmlNode meta = doc.CreateElement("meta");
                meta.Attributes.Add("name", "generator");
                meta.Attributes.Add("content", "TidyNet");
                html.SelectSingleNode("head").AppendChild(meta);
            }

            HtmlWriter writer = new HtmlWriter(_options);
            if (xmlDeclaration != null && _options.Xhtml)
            {
                writer.Append(xmlDeclaration);
                writer.NewLine();
            }
            string docType = Declaration(inputDocType);
            if (docType != null)
            {
                writer.Append(docType);
                writer.NewLine();
            }
            foreach (HtmlNode node in doc.DocumentNode.ChildNodes)
                writer.WriteNode(node, false);
            writer.NewLine();

            byte[] bytes = new UTF8Encoding(false).GetBytes(writer.ToString());
            output.Write(bytes, 0, bytes.Length);
        }

        private string Declaration(string inputDocType)
        {
            switch (_options.DocType)
            {
                case DocType.Omit: return null;
                case DocType.Strict: return _options.Xhtml ? XhtmlStrict : HtmlStrict;
                case DocType.Loose: return _options.Xhtml ? XhtmlLoose : HtmlLoose;
                case DocType.User: return inputDocType;
                // With Auto, this stub keeps the page's own declaration or else falls back to
                // Transitional. Tidy's auto mode instead chooses the declaration from what the
                // document's elements and attributes need.
                default: return inputDocType ?? (_options.Xhtml ? XhtmlLoose : HtmlLoose);
            }
        }

        /// <summary>
        /// Gives the page one html element holding a head (with a title) and a body; loose content
        /// goes into the body, head-only elements into the head.
        /// </summary>
        private static HtmlNode MendStructure(HtmlDocument doc)
        {
            HtmlNode root = doc.DocumentNode;
            HtmlNode html = null;
            foreach (HtmlNode node in root.ChildNodes)
            {
                if (node.NodeType == HtmlNodeType.Element && node.Name == "html") { html = node; break; }
            }
            if (html == null)
            {
                html = doc.CreateElement("html");
                foreach (HtmlNode node in new List<HtmlNode>(root.ChildNodes))
                {
                    if (node.NodeType == HtmlNodeType.Comment && html.ChildNodes.Count == 0) continue;
                    node.Remove();
                    html.AppendChild(node);
                }
                root.AppendChild(html);
            }
            else
            {
                // Content before or after the html element belongs inside it.
                foreach (HtmlNode node in new List<HtmlNode>(root.ChildNodes))
                {
                    if (node == html || node.NodeType == HtmlNodeType.Comment || IsBlank(node)) continue;
                    node.Remove();
                    html.AppendChild(node);
                }
            }

            HtmlNode head = null, body = null;
            foreach (HtmlNode node in html.ChildNodes)
            {
                if (node.NodeType != HtmlNodeType.Element) continue;
                if (node.Name == "head" && head == null) head = node;
                if ((node.Name == "body" || node.Name == "frameset") && body == null) body = node;
            }
            if (head == null)
            {
                head = doc.CreateElement("head");
                html.PrependChild(head);
            }
            bool newBody = body == null;
            if (newBody) body = doc.CreateElement("body");
            foreach (HtmlNode node in new List<HtmlNode>(html.ChildNodes))
            {
                if (node == head || node == body) continue;
                if (node.NodeType == HtmlNodeType.Element && HeadElements.Contains(node.Name) && (newBody || IsBefore(node, body)))
                {
                    node.Remove();
                    head.AppendChild(node);
                }
                else if (node.NodeType != HtmlNodeType.Comment && !IsBlank(node))
                {
                    bool before = !newBody && IsBefore(node, body);
                    node.Remove();
                    if (before) body.PrependChild(node); else body.AppendChild(node);
                }
            }
            if (newBody) html.AppendChild(body);
            if (head.SelectSingleNode("title") == null)
                head.PrependChild(doc.CreateElement("title"));
            return html;
        }

        private static bool IsBefore(HtmlNode node, HtmlNode other)
        {
            return node.ParentNode.ChildNodes.IndexOf(node) < other.ParentNode.ChildNodes.IndexOf(other);
        }

        private static bool IsBlank(HtmlNode node)
        {
            return node.NodeType == HtmlNodeType.Text && ((HtmlTextNode)node).Text.Trim().Length == 0;
        }

        /// <summary>
        /// Removes what Word puts into its HTML: conditional comments, o:p paragraphs without text
        /// (other prefixed elements give way to their content), Mso classes, mso- style
        /// declarations, xmlns: attributes and the ProgId/Originator meta elements.
        /// </summary>
        private static void CleanWord(HtmlNode parent)
        {
            foreach (HtmlNode node in new List<HtmlNode>(parent.ChildNodes))
            {
                if (node.NodeType == HtmlNodeType.Comment)
                {
                    string c = ((HtmlCommentNode)node).Comment;
                    if (c.StartsWith("<!--[if", StringComparison.OrdinalIgnoreCase) || c.StartsWith("<![", StringComparison.Ordinal))
                        node.Remove();
                    continue;
                }
                if (node.NodeType != HtmlNodeType.Element) continue;
                CleanWord(node);
                if (node.Name.Contains(":"))
                {
                    if (node.Name != "o:p" || node.InnerText.Replace("&nbsp;", "").Trim().Length > 0)
                    {
                        foreach (HtmlNode child in new List<HtmlNode>(node.ChildNodes))
                        {
                            child.Remove();
                            parent.InsertBefore(child, node);
                        }
                    }
                    node.Remove();
                    continue;
                }
                if (node.Name == "meta")
                {
                    string name = node.GetAttributeValue("name", "").ToLowerInvariant();
                    if (name == "progid" || name == "originator") { node.Remove(); continue; }
                }
                foreach (HtmlAttribute a in new List<HtmlAttribute>(node.Attributes))
                {
                    string an = a.Name.ToLowerInvariant();
                    if (an.StartsWith("xmlns:") || (an == "class" && a.Value.StartsWith("Mso", StringComparison.OrdinalIgnoreCase)))
                        a.Remove();
                    else if (an == "style")
                    {
                        List<string> kept = new List<string>();
                        foreach (string decl in a.Value.Split(';'))
                        {
                            if (decl.Trim().Length > 0 && !decl.Trim().StartsWith("mso-", StringComparison.OrdinalIgnoreCase))
                                kept.Add(decl.Trim());
                        }
                        if (kept.Count == 0) a.Remove(); else a.Value = string.Join(";", kept.ToArray());
                    }
                }
            }
        }
    }
}
