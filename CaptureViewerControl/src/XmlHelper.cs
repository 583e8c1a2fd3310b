using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Xsl;

namespace CaptureViewerControl
{
	/// <summary>
	/// XML helpers for the node texts: the opening tag of a node element, and the transform of the
	/// composed Treeviewdata XML into HTML (Treeviewdata2Html.xslt, embedded in the assembly).
	/// </summary>
	internal static class XmlHelper
	{
		private static XslCompiledTransform _transform;

		/// <summary>The element's opening tag with its attributes, left unclosed (no children, no end
		/// tag): HtmlNode.GetCompositeXml appends the children and the closing tag.</summary>
		public static string XmlNode2String(XmlNode node)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append('<').Append(node.Name);
			if (node.Attributes != null)
			{
				foreach (XmlAttribute attribute in node.Attributes)
				{
					sb.Append(' ').Append(attribute.Name).Append("=\"").Append(EscapeAttribute(attribute.Value)).Append('"');
				}
			}
			sb.Append('>');
			return sb.ToString();
		}

		private static string EscapeAttribute(string value)
		{
			return value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\"", "&quot;");
		}

		/// <summary>Transforms Treeviewdata XML into HTML by each node's Nodetype.</summary>
		public static string TransformXml(string xml)
		{
			if (_transform == null)
			{
				XslCompiledTransform transform = new XslCompiledTransform();
				using (Stream stream = typeof(XmlHelper).Assembly.GetManifestResourceStream("CaptureViewerControl.Treeviewdata2Html.xslt"))
				using (XmlReader reader = XmlReader.Create(stream))
				{
					transform.Load(reader);
				}
				_transform = transform;
			}
			using (XmlReader input = XmlReader.Create(new StringReader(xml)))
			using (StringWriter output = new StringWriter())
			{
				_transform.Transform(input, null, output);
				return output.ToString();
			}
		}
	}
}
