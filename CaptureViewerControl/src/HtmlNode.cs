/*
 * Tree node that renders an XML element as HTML, either alone or, when hovered or the only
 * selected node, together with its checked descendants. XmlNode is the source: RetransformText
 * serializes it into the control's XmlText, GetCompositeXml closes that text around descendant
 * fragments, and UpdateText transforms the result and caches it separately for the hovered and
 * unhovered views. Edits and style changes write to XmlNode attributes, clear the caches up the
 * parent chain, retransform and redisplay. Content taller than MaxHeight moves into a scrolling
 * container.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using ARMSoft.FlexibleTreeView.Nodes;
using ARMSoft.FlexibleTreeView.NodeControls;
using System.Xml;
using ARMSoft.FlexibleTreeView;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Drawing;

namespace CaptureViewerControl
{
	/// <summary>
	/// Styles offered in the context menu; PlainText is stored as an empty node type attribute.
	/// </summary>
	internal enum NodeStyle { OL, UL, B, P, PlainText,H1,H2,H3 };

	internal class HtmlNode : NodeWithControl
	{
		/// <summary>
		/// Rendered height in pixels above which the label moves into a scrolling container of this
		/// height.
		/// </summary>
		public const int MaxHeight = 200;
		public const string NodeTypeAttribute = "Nodetype";

		private HtmlControl _htmlControl;
		private HtmlContainer _contentContainer;
		private ContextMenuStrip _contextMenu;

		public HtmlControl HtmlControl
		{
			get { return _htmlControl; }
			set { _htmlControl = value; }
		}

		public HtmlContainer ContentContainer
		{
			get 
			{
				if(_contentContainer==null)
				{
					_contentContainer = new HtmlContainer();
					_contentContainer.Height = MaxHeight;
					_contentContainer.AutoScroll = true;
				}
				return _contentContainer;
			}
		}

		internal XmlNode XmlNode;

		/// <summary>
		/// Hovered cache: the transformed HTML and the container built from it, reused until
		/// ClearCache.
		/// </summary>
		public string HoveredTransformedHtml { get; private set; }

		public System.Drawing.Html.InitialContainer HoveredHtmlContent { get; private set; }

		public string UnhoveredTransformedHtml { get; set; }

		public bool IsHovered
		{
			get
			{
				if (IsSelected)
				{
					// With several nodes selected, none shows the expanded view; a single selected
					// node shows it even when not hot.
					return Treeview.SelectedNodesCount == 1;
				}
				return IsHot;
			}
		}

		public bool ShowsHierarchy { get; set; }

		public void WrapHtmlControl()
		{
			ContentContainer.Controls.Add(HtmlControl);
			HtmlControl.Location = Point.Empty;
			// Widened by one scroll-bar width so the vertical scroll bar does not cover the label.
			ContentContainer.Width = HtmlControl.Width + SystemInformation.VerticalScrollBarWidth;
		}

		/// <summary>
		/// XmlText leaves its Node element open; the closing tags appended here and in
		/// ComposeXmlText complete a single Treeviewdata document.
		/// </summary>
		public string GetCompositeXml(bool includeChildren)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("<Treeviewdata>");
			sb.Append(HtmlControl.XmlText);
			if (includeChildren)
			{
				foreach (HtmlNode node in Nodes)
				{
					ComposeXmlText(node, sb);
				}
			}
			sb.Append("</Node></Treeviewdata>");
			return sb.ToString();
		}

		private void ComposeXmlText(HtmlNode node, StringBuilder sb)
		{
			// An unchecked node is skipped together with its whole subtree, including checked
			// descendants.
			if (node.CheckState == eCheckState.Checked)
			{
				sb.Append(node.HtmlControl.XmlText);
				foreach (HtmlNode htmlNode in node.Nodes)
				{
					ComposeXmlText(htmlNode, sb);
				}
				sb.Append("</Node>");
			}
		}

		internal void ShowContextMenu(Point location)
		{
			// The menu is rebuilt on each call, and one style entry is added for each allowed
			// NodeStyle.
			_contextMenu = new ContextMenuStrip();
			ToolStripMenuItem modify = new ToolStripMenuItem("Edit");
			modify.Click += edit_Click;
			_contextMenu.Items.Add(modify);
			_contextMenu.Items.Add(new ToolStripSeparator());
			ToolStripMenuItem itemMode = new ToolStripMenuItem("Change style");
			_contextMenu.Items.Add(itemMode);
			foreach (NodeStyle nodeType in Enum.GetValues(typeof (NodeStyle)))
			{
				if (IsNodeTypeAllowed(nodeType))
				{
					modify = new ToolStripMenuItem(NodeType2String(nodeType));
					modify.Tag = nodeType;
					modify.Click += item_Click;
					itemMode.DropDownItems.Add(modify);
				}
			}
			_contextMenu.Show(location, ToolStripDropDownDirection.BelowRight);
		}

		private void edit_Click(object sender, EventArgs e)
		{
			EditText();
		}

		public void EditText()
		{
			EditForm editForm = new EditForm();
			// The edited value replaces the Text attribute. Ancestors' hovered views embed this
			// node, so their caches are cleared too before re-rendering.
			XmlAttribute attribute = XmlNode.Attributes["Text"];
			editForm.EditText = attribute.Value;
			if (editForm.ShowDialog() == DialogResult.OK)
			{
				attribute.Value = editForm.EditText;
				ClearCache(true, true);
				RetransformText();
				UpdateText(false);
			}
		}

		private void item_Click(object sender, EventArgs e)
		{
			NodeStyle nodeStyle = (NodeStyle)((ToolStripMenuItem)sender).Tag;
            string nodeType = (nodeStyle != NodeStyle.PlainText) ? nodeStyle.ToString() : string.Empty;
			// H2 stores "H2", while Plain text stores an empty string.
			XmlNode.Attributes[NodeTypeAttribute].Value = nodeType;
			RetransformText();
			ClearCache(true, true);
			UpdateText(false);
		}

		private string NodeType2String(NodeStyle style)
		{
			switch (style)
			{

				case NodeStyle.OL : 
					return "Ordered List";
				case NodeStyle.UL : 
					return "Unordered List";
				case NodeStyle.B : 
					return "Bold";
				case NodeStyle.P :
					return "Paragraph";
				case NodeStyle.PlainText : 
					return "Plain text";
				case NodeStyle.H1:
					return "Header 1";
				case NodeStyle.H2:
					return "Header 2";
				case NodeStyle.H3:
					return "Header 3";
				default:
					throw new ArgumentOutOfRangeException("type");
			}
		}

		private bool IsNodeTypeAllowed(NodeStyle style)
		{
			switch (style)
			{
				case NodeStyle.OL:
				case NodeStyle.UL:
				case NodeStyle.B:
				case NodeStyle.P:
				case NodeStyle.PlainText:
				case NodeStyle.H1:
				case NodeStyle.H2:
				case NodeStyle.H3:
					return true;

				default:
					return false;
			}
		}

		public void RetransformText()
		{
			// Keeps the node's Text and the control's XmlText in step with the XML element.
			HtmlControl.XmlText = XmlHelper.XmlNode2String(this.XmlNode);
			Text = HtmlControl.XmlText;
		}

		public void UpdateText(bool includeChildren)
		{
			Treeview.BeginUpdate();
			// The hovered path reattaches the cached container when present; otherwise it
			// transforms the composite that includes children and caches both the HTML and the
			// container the label built from it.
			if (IsHovered)
			{
				if (HoveredHtmlContent != null)
					HtmlControl.AttachContainer(HoveredHtmlContent,HoveredTransformedHtml);
				else
				{
					HoveredTransformedHtml = XmlHelper.TransformXml(GetCompositeXml(true));
					HtmlControl.Text = HoveredTransformedHtml;
					HoveredHtmlContent = HtmlControl.HtmlContainer;
				}
				ShowsHierarchy = true;
			}
			else
			{
				string tmpText;
				// The unhovered view includes no children and is cached until a complete
				// ClearCache.
				if (UnhoveredTransformedHtml != null)
				{
					tmpText = UnhoveredTransformedHtml;
				}
				else
				{
					tmpText = UnhoveredTransformedHtml = XmlHelper.TransformXml(GetCompositeXml(false));
				}
				HtmlControl.Text = tmpText;
				ShowsHierarchy = false;
			}
			// The node hosts the scrolling wrapper only when the rendered label exceeds MaxHeight.
			if (HtmlControl.Height > MaxHeight)
			{
				WrapHtmlControl();
				this.Container.Control = ContentContainer;
			}
			else
			{
				this.Container.Control = HtmlControl;
			}
			if (includeChildren)
			{
				foreach (HtmlNode node in Nodes)
				{
					node.UpdateText(true);
				}
			}
			// Paired with BeginUpdate above so that recursive child updates repaint once.
			Treeview.EndUpdate();
		}

		/// <summary>
		/// The hovered cache is always dropped; complete also drops the unhovered cache.
		/// </summary>
		public void ClearCache(bool complete)
		{
			ClearCache(complete, false);
		}
		public void ClearCache(bool complete, bool clearParents)
		{
			HoveredTransformedHtml = null;
			HoveredHtmlContent = null;
			if (complete)
			{
				UnhoveredTransformedHtml = null;
			}
			if(clearParents)
			{
				// Parents' hovered views include this node's XML, so they are cleared with the
				// same completeness.
				foreach(HtmlNode parent in AllParentNodes)
				{
					parent.ClearCache(complete,clearParents);
				}
			}
		}
	}
}
