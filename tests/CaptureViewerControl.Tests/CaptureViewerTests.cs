/*
 * Tests how an HtmlNode turns itself and its checked descendants into Treeviewdata XML, how
 * XmlHelper.TransformXml renders that XML as HTML according to each node's type, and when a node
 * in a FlexibleTreeViewEx shows its children in its own row.
 */
using System.Xml;
using ARMSoft.FlexibleTreeView;
using Xunit;

namespace CaptureViewerControl.Tests
{
	public class CaptureViewerTests
	{
		/// <summary>
		/// Makes a node whose XmlNode holds Text and the node type, whose HtmlControl keeps that
		/// element as XML text, and whose check state follows check.
		/// </summary>
		private static HtmlNode NewNode(XmlDocument doc, string text, string type, bool check)
		{
			XmlElement e = doc.CreateElement("Node");
			e.SetAttribute("Text", text);
			e.SetAttribute(HtmlNode.NodeTypeAttribute, type);
			HtmlNode node = new HtmlNode { XmlNode = e, HtmlControl = new HtmlControl() };
			node.HtmlControl.XmlText = XmlHelper.XmlNode2String(e);
			node.CheckState = check ? eCheckState.Checked : eCheckState.Unchecked;
			return node;
		}

		[Fact]
		public void CompositeXmlKeepsOnlyCheckedChildren()
		{
			XmlDocument doc = new XmlDocument();
			HtmlNode root = NewNode(doc, "Steps & <tips>", "OL", false);
			HtmlNode one = NewNode(doc, "One", "", true);
			HtmlNode oneSub = NewNode(doc, "Sub", "B", true);
			HtmlNode two = NewNode(doc, "Two", "", false);
			HtmlNode twoSub = NewNode(doc, "Hidden", "", true);
			one.Nodes.Add(oneSub);
			two.Nodes.Add(twoSub);
			root.Nodes.Add(one);
			root.Nodes.Add(two);

			// False writes only the node's own element, with the & and < in Text escaped.
			Assert.Equal("<Treeviewdata><Node Text=\"Steps &amp; &lt;tips&gt;\" Nodetype=\"OL\"></Node></Treeviewdata>", root.GetCompositeXml(false));
			// True nests the checked children with their own checked children; Two is unchecked,
			// so Hidden under it is dropped even though Hidden is checked.
			string xml = root.GetCompositeXml(true);
			Assert.Equal("<Treeviewdata><Node Text=\"Steps &amp; &lt;tips&gt;\" Nodetype=\"OL\"><Node Text=\"One\" Nodetype=\"\">"
				+ "<Node Text=\"Sub\" Nodetype=\"B\"></Node></Node></Node></Treeviewdata>", xml);
			Assert.Equal("Steps &amp; &lt;tips&gt;<ol><li>One<b>Sub</b></li></ol>", XmlHelper.TransformXml(xml));
		}

		[Theory]
		[InlineData("OL", "T<ol><li>c</li></ol>")]
		[InlineData("B", "<b>T</b>c")]
		[InlineData("", "Tc")]
		public void TransformXmlFollowsTheNodeStyle(string style, string html)
		{
			string xml = "<Treeviewdata><Node Text=\"T\" Nodetype=\"" + style + "\"><Node Text=\"c\" Nodetype=\"\"></Node></Node></Treeviewdata>";
			Assert.Equal(html, XmlHelper.TransformXml(xml));
		}

		[Fact]
		public void SelectedNodeShowsItsCheckedChildrenInItsRow()
		{
			XmlDocument doc = new XmlDocument();
			using (FlexibleTreeViewEx tree = new FlexibleTreeViewEx())
			{
				HtmlNode root = NewNode(doc, "List", "UL", true);
				root.Nodes.Add(NewNode(doc, "Item", "", true));
				root.AttachTo(tree.Root);

				root.UpdateText(false);
				Assert.Equal("List<ul></ul>", root.HtmlControl.Text);
				// While unselected, the row shows an empty list; after Select and
				// ClearCache(true), it lists the checked child Item.
				root.Select();
				root.ClearCache(true);
				root.UpdateText(false);
				Assert.Equal("List<ul><li>Item</li></ul>", root.HtmlControl.Text);
			}
		}
	}
}
