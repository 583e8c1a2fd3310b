// Stand-in for Microsoft Access's object definitions: the text form that Application.SaveAsText
// writes and LoadFromText reads ("Begin Form" ... "Name =\"x\"" ... nested "Begin Label" ...
// "End"; a bare "Begin" ... "End" groups the child objects). Parsed into a tree that keeps its
// order, so a definition changed through the object model is written back in the same form.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Microsoft.Office.Interop.Access
{
    internal sealed class DefinitionNode
    {
        public string Kind;
        public readonly List<KeyValuePair<string, string>> Props = new List<KeyValuePair<string, string>>();
        public readonly List<DefinitionNode> Children = new List<DefinitionNode>();
        /// <summary>Listed inside its parent's bare Begin ... End group.</summary>
        public bool InGroup;
        /// <summary>Top of the file, before the object ("Version =20" ...).</summary>
        public readonly List<string> Header = new List<string>();

        public static DefinitionNode Load(string file)
        {
            return Parse(File.ReadAllLines(file));
        }

        public static DefinitionNode Parse(IEnumerable<string> lines)
        {
            DefinitionNode root = null;
            var stack = new Stack<DefinitionNode>();
            var groups = new Stack<bool>();   // per open Begin: true = bare group
            var header = new List<string>();
            string lastKey = null;
            DefinitionNode lastNode = null;
            IEnumerator<string> e = lines.GetEnumerator();
            while (e.MoveNext())
            {
                string line = e.Current.Trim();
                if (line.Length == 0) continue;
                if (line == "Begin")
                {
                    groups.Push(true);
                }
                else if (line.StartsWith("Begin ", StringComparison.Ordinal))
                {
                    var node = new DefinitionNode { Kind = line.Substring(6).Trim() };
                    if (stack.Count == 0) { root = node; node.Header.AddRange(header); }
                    else { node.InGroup = groups.Count > 0 && groups.Peek(); stack.Peek().Children.Add(node); }
                    stack.Push(node);
                    groups.Push(false);
                }
                else if (line == "End")
                {
                    if (groups.Count > 0 && !groups.Pop()) stack.Pop();
                }
                else if (stack.Count == 0)
                {
                    header.Add(line);
                }
                else if (line.StartsWith("\"", StringComparison.Ordinal) && lastKey != null && lastNode == stack.Peek())
                {
                    // continuation of a long string value
                    var props = lastNode.Props;
                    var last = props[props.Count - 1];
                    props[props.Count - 1] = new KeyValuePair<string, string>(last.Key, last.Value + "\n" + line);
                }
                else
                {
                    int eq = line.IndexOf('=');
                    string key = eq < 0 ? line : line.Substring(0, eq).Trim();
                    string raw = eq < 0 ? string.Empty : line.Substring(eq + 1).Trim();
                    if (raw == "Begin")
                    {
                        // a binary value: its lines up to End belong to it
                        var sb = new StringBuilder("Begin");
                        while (e.MoveNext() && e.Current.Trim() != "End") sb.Append('\n').Append(e.Current.Trim());
                        raw = sb.Append("\nEnd").ToString();
                    }
                    stack.Peek().Props.Add(new KeyValuePair<string, string>(key, raw));
                    lastKey = key;
                    lastNode = stack.Peek();
                }
            }
            // Access's LoadFromText rejects a malformed definition with an error. This parser
            // throws only when no "Begin ..." line opens an object. It otherwise accepts a missing
            // End, and it ignores an End that has no open Begin.
            if (root == null) throw new InvalidDataException("No object definition (Begin ...) found");
            return root;
        }

        public void Save(string file)
        {
            var sb = new StringBuilder();
            foreach (string h in Header) sb.Append(h).Append("\r\n");
            Write(sb, 0);
            // Writes UTF-8 without a byte order mark, whereas Access's own SaveAsText writes forms
            // and reports as UTF-16 text. Load can read either, because File.ReadAllLines goes by
            // the byte order mark.
            File.WriteAllText(file, sb.ToString(), new UTF8Encoding(false));
        }

        private void Write(StringBuilder sb, int level)
        {
            string pad = new string(' ', level * 4);
            sb.Append(pad).Append("Begin ").Append(Kind).Append("\r\n");
            foreach (var p in Props)
            {
                string[] parts = p.Value.Split('\n');
                sb.Append(pad).Append("    ").Append(p.Key).Append(" =").Append(parts[0]).Append("\r\n");
                for (int i = 1; i < parts.Length; i++) sb.Append(pad).Append("    ").Append(parts[i]).Append("\r\n");
            }
            int k = 0;
            while (k < Children.Count)
            {
                if (Children[k].InGroup)
                {
                    sb.Append(pad).Append("    Begin\r\n");
                    while (k < Children.Count && Children[k].InGroup) Children[k++].Write(sb, level + 2);
                    sb.Append(pad).Append("    End\r\n");
                }
                else Children[k++].Write(sb, level + 1);
            }
            sb.Append(pad).Append("End\r\n");
        }

        public string Raw(string key)
        {
            foreach (var p in Props) if (string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase)) return p.Value;
            return null;
        }

        public bool Has(string key) { return Raw(key) != null; }

        /// <summary>The value as text: quotes taken off, doubled quotes made single, continued
        /// lines joined.</summary>
        public string Text(string key, string dflt = "")
        {
            string raw = Raw(key);
            return raw == null ? dflt : Unquote(raw);
        }

        public int Int(string key, int dflt = 0)
        {
            string raw = Raw(key);
            int v;
            return raw != null && int.TryParse(Unquote(raw), out v) ? v : dflt;
        }

        /// <summary>Yes/no values: "NotDefault" stands for the opposite of the default.</summary>
        public bool Bool(string key, bool dflt)
        {
            string raw = Raw(key);
            if (raw == null) return dflt;
            string v = Unquote(raw);
            if (string.Equals(v, "NotDefault", StringComparison.OrdinalIgnoreCase)) return !dflt;
            if (v == "0" || string.Equals(v, "False", StringComparison.OrdinalIgnoreCase) || string.Equals(v, "No", StringComparison.OrdinalIgnoreCase)) return false;
            return true;
        }

        public void Set(string key, string raw)
        {
            for (int i = 0; i < Props.Count; i++)
                if (string.Equals(Props[i].Key, key, StringComparison.OrdinalIgnoreCase))
                {
                    Props[i] = new KeyValuePair<string, string>(Props[i].Key, raw);
                    return;
                }
            Props.Add(new KeyValuePair<string, string>(key, raw));
        }

        public void SetText(string key, string value)
        {
            Set(key, "\"" + (value ?? string.Empty).Replace("\"", "\"\"") + "\"");
        }

        public static string Unquote(string raw)
        {
            var sb = new StringBuilder();
            foreach (string part in raw.Split('\n'))
            {
                string p = part.Trim();
                if (p.Length >= 2 && p[0] == '"' && p[p.Length - 1] == '"') p = p.Substring(1, p.Length - 2).Replace("\"\"", "\"");
                sb.Append(p);
            }
            return sb.ToString();
        }
    }
}
