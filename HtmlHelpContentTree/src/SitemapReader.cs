using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// One &lt;LI&gt; of a sitemap list (.hhc, .hhk): its OBJECTs, each a list of name/value
	/// params, and the entries of the nested &lt;UL&gt;.
	/// </summary>
	internal class SitemapEntry
	{
		public List<List<KeyValuePair<string, string>>> Objects = new List<List<KeyValuePair<string, string>>>();
		public List<SitemapEntry> Children = new List<SitemapEntry>();
	}

	/// <summary>
	/// Reads the sitemap format of HTML Help contents and index files: the body text before the
	/// first &lt;UL&gt; is the header (site properties), the nested lists are the entries.
	/// </summary>
	internal static class SitemapReader
	{
		private static readonly Regex _tag = new Regex(@"<!--.*?-->|<\s*(/?)\s*([A-Za-z]+)([^>]*)>", RegexOptions.Singleline);
		private static readonly Regex _attribute = new Regex(@"([\w-]+)\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))");
		private static readonly Regex _bodyStart = new Regex(@"<BODY[^>]*>", RegexOptions.IgnoreCase);

		public static List<SitemapEntry> Read(string fileName, out string header)
		{
			header = string.Empty;
			List<SitemapEntry> root = new List<SitemapEntry>();
			if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName)) return root;

			string text = ReadText(fileName);
			Match body = _bodyStart.Match(text);
			int headerStart = body.Success ? body.Index + body.Length : 0;

			Stack<List<SitemapEntry>> levels = new Stack<List<SitemapEntry>>();
			List<KeyValuePair<string, string>> currentObject = null;

			for (Match m = _tag.Match(text, headerStart); m.Success; m = m.NextMatch())
			{
				if (m.Value.StartsWith("<!--")) continue;
				bool closing = m.Groups[1].Value.Length > 0;
				string tag = m.Groups[2].Value.ToUpperInvariant();

				if (levels.Count == 0)
				{
					// Everything before the first list belongs to the header.
					if (tag != "UL" || closing) continue;
					header = text.Substring(headerStart, m.Index - headerStart).Trim();
					levels.Push(root);
					continue;
				}

				List<SitemapEntry> level = levels.Peek();
				switch (tag)
				{
					case "UL":
						if (closing)
						{
							if (levels.Count > 1) levels.Pop();
						}
						else
						{
							levels.Push(level.Count > 0 ? level[level.Count - 1].Children : level);
						}
						break;
					case "LI":
						if (!closing) level.Add(new SitemapEntry());
						break;
					case "OBJECT":
						if (closing)
						{
							currentObject = null;
						}
						else if (Attribute(m.Groups[3].Value, "type").Equals("text/sitemap", StringComparison.OrdinalIgnoreCase))
						{
							if (level.Count == 0) level.Add(new SitemapEntry());
							currentObject = new List<KeyValuePair<string, string>>();
							level[level.Count - 1].Objects.Add(currentObject);
						}
						break;
					case "PARAM":
						if (currentObject != null)
						{
							currentObject.Add(new KeyValuePair<string, string>(
								Attribute(m.Groups[3].Value, "name"),
								HttpUtility.HtmlDecode(Attribute(m.Groups[3].Value, "value"))));
						}
						break;
				}
			}
			return root;
		}

		private static string Attribute(string attributes, string name)
		{
			foreach (Match a in _attribute.Matches(attributes))
			{
				if (a.Groups[1].Value.Equals(name, StringComparison.OrdinalIgnoreCase))
					return a.Groups[2].Success ? a.Groups[2].Value : a.Groups[3].Success ? a.Groups[3].Value : a.Groups[4].Value;
			}
			return string.Empty;
		}

		/// <summary>
		/// Files with a byte order mark or valid UTF-8 are read as such; others are taken as
		/// Windows-1252, the usual encoding of files written by HTML Help Workshop.
		/// </summary>
		private static string ReadText(string fileName)
		{
			byte[] bytes = File.ReadAllBytes(fileName);
			using (StreamReader reader = new StreamReader(new MemoryStream(bytes), new UTF8Encoding(false, true), true))
			{
				try
				{
					return reader.ReadToEnd();
				}
				catch (DecoderFallbackException)
				{
				}
			}
			try
			{
				return Encoding.GetEncoding(1252).GetString(bytes);
			}
			catch
			{
				return Encoding.Default.GetString(bytes);
			}
		}
	}
}
