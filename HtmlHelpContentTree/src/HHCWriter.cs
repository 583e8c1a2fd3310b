using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Text.RegularExpressions;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// HTML Help content file creator.
	/// </summary>
	internal sealed class HHCWriter
	{
		/// <summary>
		/// Writes contant file with the specifies content.
		/// </summary>
		/// <param name="hhcFilename">Path do destination hhc-file.</param>
		/// <param name="ftv">List of toc items.</param>
		/// <param name="properties">Properties xml.</param>
		public static void WriteHHC(string hhcFilename, ARMSoft.FlexibleTreeView.FlexibleTreeView ftv, string properties)
		{
			//1. Check parameters

			//1.1 Check whether content file name is specified correctly
			if (string.IsNullOrEmpty(hhcFilename)) return;

			//1.2 Check whether destination directory is exist
			string ihhcFileDirectory = Path.GetDirectoryName(hhcFilename);
			// A missing directory writes nothing and reports no error.
			if (!Directory.Exists(ihhcFileDirectory)) return;

			StringBuilder contentTreeBuilder = new StringBuilder();
			TextWriter tw = new StringWriter(contentTreeBuilder);
			// The corrections below match "\r\n"; XmlTextWriter ends lines with the writer's NewLine.
			tw.NewLine = "\r\n";

			//2. Building content tree xml string
			XmlTextWriter writer = new XmlTextWriter(tw);
			// The regex corrections match the line breaks and layout that indentation produces.
			// Turning it off would leave the tree uncorrected.
			writer.Formatting = System.Xml.Formatting.Indented;
			writer.Indentation = 4;

			writer.WriteStartElement("UL");
			foreach (Node node in ftv.Nodes)
			{
				SerializeNode(node, writer);
			}
			writer.WriteEndElement();


			string contentTree = properties;
			if (contentTree.Length > 0)
				contentTree += "\r\n";

			contentTree += CorrectContentTree(contentTreeBuilder.ToString());

			// 3. Write content file to disk
			string html =
				"<!DOCTYPE HTML PUBLIC \"-//IETF//DTD HTML//EN\">" +
				"\r\n" +
				"<HTML>" +
				"\r\n" +
				"<HEAD>" +
				"\r\n" +
				"<meta name=\"GENERATOR\" content=\"Microsoft&reg; HTML Help Workshop 4.1\">" +
				"\r\n" +
				"<!-- Sitemap 1.0 -->" +
				"\r\n" +
				"<!-- Put Java help object tag here -->" +
				"\r\n" +
				"</HEAD>" +
				"\r\n" +
				"<BODY>" +
				"\r\n" +
				contentTree +
				"</BODY>" +
				"\r\n" +
				"</HTML>";

			// Overwrites any existing file, written as UTF-8.
			using (StreamWriter sw = new StreamWriter(hhcFilename, false, Encoding.UTF8))
			{
				sw.Write(html);
				sw.Flush();
			}

		}

		/// <summary>
		/// Appends content file node serializer.
		/// </summary>
		/// <param name="n">Current node.</param>
		/// <param name="xmlWriter">XmlTextWriter to write data.</param>
		private static void SerializeNode(Node n, XmlTextWriter xmlWriter)
		{
			TOCItem item = null;
			try
			{
				// A node that is not bound to a TOCItem fails the cast here. It is skipped
				// together with all its children.
				item = (TOCItem)((ARMSoft.FlexibleTreeView.Data.Nodes.BindableNode)n).BoundObject;
			}
			catch
			{
			}

			if (item == null) return;

			xmlWriter.WriteStartElement("LI");

			xmlWriter.WriteStartElement("OBJECT");
			xmlWriter.WriteAttributeString("type", "text/sitemap");

			xmlWriter.WriteStartElement("param");
			xmlWriter.WriteAttributeString("name", "Name");
			xmlWriter.WriteAttributeString("value", lorbetec.Utils.HtmlEncode(item.Name));
			xmlWriter.WriteEndElement();

			xmlWriter.WriteStartElement("param");
			xmlWriter.WriteAttributeString("name", "Local");
			xmlWriter.WriteAttributeString("value", lorbetec.Utils.HtmlEncode(item.Local));
			xmlWriter.WriteEndElement();

			if (item.InfoTypeStrings.Count > 0)
			{
				for (int j = 0; j < item.InfoTypeStrings.Count; j++)
				{
					xmlWriter.WriteStartElement("param");
					xmlWriter.WriteAttributeString("name", "Type");
					xmlWriter.WriteAttributeString("value", item.InfoTypeStrings[j].ToString());
					xmlWriter.WriteEndElement();
				}
			}

			if ((object)item.ImageNumber != null)
			{
				xmlWriter.WriteStartElement("param");
				xmlWriter.WriteAttributeString("name", "ImageNumber");
				xmlWriter.WriteAttributeString("value", item.ImageNumber);
				xmlWriter.WriteEndElement();
			}
			xmlWriter.WriteEndElement();

			if (item.MergeItem != null)
			{
				xmlWriter.WriteStartElement("OBJECT");
				xmlWriter.WriteAttributeString("type", "text/sitemap");

				xmlWriter.WriteStartElement("param");
				xmlWriter.WriteAttributeString("name", "Merge");
				xmlWriter.WriteAttributeString("value", item.MergeItem.MergeLink);
				xmlWriter.WriteEndElement();

				xmlWriter.WriteEndElement();
			}

			// Always opened, so children nest under this item. When it stays empty it is removed
			// later.
			xmlWriter.WriteStartElement("UL");
			foreach (Node c in n.Nodes)
			{
				SerializeNode(c, xmlWriter);
			}
			xmlWriter.WriteEndElement();

			xmlWriter.WriteEndElement();
		}

		/// <summary>
		/// Corrects content file.
		/// </summary>
		/// <param name="contentTree">Content file contant.</param>
		/// <returns>Corrected content file.</returns>
		private static string CorrectContentTree(string contentTree)
		{
		    // Indented output puts each tag on its own line. This joins the OBJECT onto its LI
		    // line, giving the sitemap layout "<LI> <OBJECT".
		    contentTree = Regex.Replace(contentTree, @"<LI>\r\n.*?<OBJECT", @"<LI> <OBJECT", RegexOptions.Multiline | RegexOptions.IgnoreCase);
		    // Sitemap items have no closing tag, so each line holding only "</LI>" is dropped.
		    contentTree = Regex.Replace(contentTree, @"\r\n.*?</LI>\r\n", "\r\n", RegexOptions.Multiline | RegexOptions.IgnoreCase);
		    // Every node writes a UL, even with no children. Those empty lists come out
		    // self-closed and are removed here.
		    contentTree = Regex.Replace(contentTree, @"\r\n.*?<UL />\r\n", "\r\n", RegexOptions.Multiline | RegexOptions.IgnoreCase);

			contentTree = contentTree.Replace(" />", ">");
			// Names and links are HTML-encoded before writing, and the XML writer escapes the
			// ampersand again. These lines undo that second escaping.
			contentTree = contentTree.Replace("&amp;gt;", "&gt;");
			contentTree = contentTree.Replace("&amp;lt;", "&lt;");
			contentTree = contentTree.Replace("&amp;quot;", "&quot;");
			contentTree = contentTree.Replace("&amp;amp;", "&amp;");
			// Must run before the general "&amp;#" rule, or "&#38;" would be left in place of
			// "&amp;".
			contentTree = contentTree.Replace("&amp;#38;", "&amp;");
			contentTree = contentTree.Replace("&amp;#", "&#");

			return contentTree;
		}
	}
}
