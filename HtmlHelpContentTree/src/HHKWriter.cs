/*
 * Serialises index keywords to an HTML Help .hhk file, either from the tree view's bound nodes or
 * from a flat list linked by ParentId. Both paths build the nested UL list into a StringBuilder
 * through Open, WriteItem and Close, then Write wraps it in a fixed HTML head plus the saved
 * header text and saves it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using ARMSoft.FlexibleTreeView.Data.Nodes;
using ARMSoft.FlexibleTreeView.Nodes;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// HTML Help index file creator: the same file layout HHCWriter writes for contents, one
	/// sitemap OBJECT per keyword with a Name/Local pair per topic.
	/// </summary>
	internal sealed class HHKWriter
	{
		/// <summary>Writes the keywords in the order and nesting the tree shows them.</summary>
		public static void WriteHHK(string hhkFilename, ARMSoft.FlexibleTreeView.FlexibleTreeView ftv, string properties)
		{
			StringBuilder list = new StringBuilder();
			WriteNodes(ftv.Nodes, list, 0);
			Write(hhkFilename, list, properties);
		}

		/// <summary>Writes a flat list, nesting each item under the one its ParentId names.</summary>
		public static void WriteHHK(string hhkFilename, List<IndexItem> items, string properties)
		{
			StringBuilder list = new StringBuilder();
			// Roots are items with no ParentId or whose ParentId matches no Id, so orphans are
			// written at top level instead of being lost.
			List<IndexItem> roots = items.FindAll(i => i.ParentId == null || !items.Exists(p => p.Id == i.ParentId));
			WriteItems(roots, items, list, 0);
			Write(hhkFilename, list, properties);
		}

		private static void WriteNodes(System.Collections.IEnumerable nodes, StringBuilder sb, int level)
		{
			Open(sb, level);
			foreach (Node node in nodes)
			{
				BindableNode bound = node as BindableNode;
				IndexItem item = bound == null ? null : bound.BoundObject as IndexItem;
				// Nodes not bound to an IndexItem are skipped together with their whole subtree.
				if (item == null) continue;
				WriteItem(item, sb, level);
				if (node.Nodes.Count > 0) WriteNodes(node.Nodes, sb, level + 1);
			}
			Close(sb, level);
		}

		private static void WriteItems(List<IndexItem> level, List<IndexItem> all, StringBuilder sb, int depth)
		{
			Open(sb, depth);
			foreach (IndexItem item in level)
			{
				WriteItem(item, sb, depth);
				// Children are found by scanning the whole list for each item; excluding the item
				// itself stops one that names its own Id as parent from recursing without end.
				List<IndexItem> children = all.FindAll(c => c.ParentId == item.Id && c != item);
				if (children.Count > 0) WriteItems(children, all, sb, depth + 1);
			}
			Close(sb, depth);
		}

		private static void Open(StringBuilder sb, int level)
		{
			sb.Append('\t', level).Append("<UL>\r\n");
		}

		private static void Close(StringBuilder sb, int level)
		{
			sb.Append('\t', level).Append("</UL>\r\n");
		}

		private static void WriteItem(IndexItem item, StringBuilder sb, int level)
		{
			// Objects sit one tab deeper than their list and params two: at level 0 the UL has no
			// tab, the LI one and each param two.
			string indent = new string('\t', level + 1);
			sb.Append(indent).Append("<LI> <OBJECT type=\"text/sitemap\">\r\n");
			Param(sb, indent, "Name", item.KeyWord);
			foreach (IndexTopic topic in item.Topics)
			{
				// A single topic titled like its keyword needs no title of its own.
				if (item.Topics.Count > 1 || topic.Title != item.KeyWord)
					Param(sb, indent, "Name", topic.Title);
				Param(sb, indent, "Local", topic.HtmlFile);
			}
			sb.Append(indent).Append("\t</OBJECT>\r\n");
		}

		private static void Param(StringBuilder sb, string indent, string name, string value)
		{
			sb.Append(indent).Append("\t<param name=\"").Append(name).Append("\" value=\"")
				.Append(lorbetec.Utils.HtmlEncode(value ?? string.Empty)).Append("\">\r\n");
		}

		private static void Write(string hhkFilename, StringBuilder list, string properties)
		{
			// A missing file name or directory returns without writing anything.
			if (string.IsNullOrEmpty(hhkFilename)) return;
			if (!Directory.Exists(Path.GetDirectoryName(hhkFilename))) return;

			string html =
				"<!DOCTYPE HTML PUBLIC \"-//IETF//DTD HTML//EN\">\r\n" +
				"<HTML>\r\n" +
				"<HEAD>\r\n" +
				"<meta name=\"GENERATOR\" content=\"Microsoft&reg; HTML Help Workshop 4.1\">\r\n" +
				"<!-- Sitemap 1.0 -->\r\n" +
				"</HEAD>\r\n" +
				"<BODY>\r\n" +
				(string.IsNullOrEmpty(properties) ? "" : properties + "\r\n") +
				list.ToString() +
				"</BODY>\r\n" +
				"</HTML>";

			// false overwrites any existing file; Encoding.UTF8 writes a byte order mark at the
			// start.
			using (StreamWriter sw = new StreamWriter(hhkFilename, false, Encoding.UTF8))
			{
				sw.Write(html);
			}
		}
	}
}
