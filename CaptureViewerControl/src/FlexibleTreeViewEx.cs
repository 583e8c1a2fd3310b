/*
 * Extends the tree view so dragged nodes carry their rendered HTML plus a plain-text copy, and so
 * F2 edits a lone selected node. Dragging joins every node's HTML text into one buffer, wraps it
 * for the clipboard HTML format, then strips tags from that same buffer to supply the text
 * formats.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace CaptureViewerControl
{
	internal class FlexibleTreeViewEx : FlexibleTreeView 
	{
		protected override DataObject CreateDragDataObject(List<Node> pNodes,
		                                                   DragDropEffects pAllowedEffects)
		{
			StringBuilder sb = new StringBuilder();
			DataObject returnObject = new DragDropContent(this, pNodes);
			foreach (HtmlNode node in pNodes)
			{
				sb.Append(node.HtmlControl.Text);
			}
			    
			string html = HtmlClipboardHelper.PrepareHtmlForClipboard(sb.ToString());
			// Re-decodes the UTF-8 bytes with the code page returned for 0, so the string stored
			// on the data object carries the UTF-8 byte values of the HTML.
			string strHtml = Encoding.GetEncoding(0).GetString(Encoding.UTF8.GetBytes(html));
			returnObject.SetText(strHtml, TextDataFormat.Html);
			//Also provide plain text.
			RemoveHtmlTags(sb);
			// Text formats are added only when something remains after stripping tags.
			if (sb.Length>0)
			{
				returnObject.SetText(sb.ToString(), TextDataFormat.Text);
				returnObject.SetData("System.String", sb.ToString());
			}
			return returnObject;
		}

		/// <summary>
		/// Matches come from the original string, so each offset is reduced by the characters
		/// already removed; for "&lt;b&gt;x&lt;/b&gt;" the tags at 0 (length 3) and 4 (length 4)
		/// are removed at 0, then at 1, leaving "x".
		/// </summary>
		private void RemoveHtmlTags(StringBuilder sb)
		{
			int index = 0;
			foreach (Match match in Regex.Matches(sb.ToString(), @"<[^<>]*>"))
			{
				sb.Remove(match.Index - index, match.Length);
				index += match.Length;
			}
		}

		protected override void OnKeyDown(KeyEventArgs pArgs)
		{
			// F2 with several nodes selected does nothing extra, and the base handler runs in
			// every case.
			if (pArgs.KeyCode == Keys.F2 && SelectedNodesCount == 1)
			{
				HtmlNode selectedNode = (HtmlNode)SelectedNode;
				selectedNode.EditText();
			}
			base.OnKeyDown(pArgs);
		}
	}
}
