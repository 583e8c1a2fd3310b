using System.Text;

namespace CaptureViewerControl
{
	/// <summary>
	/// Wraps an HTML fragment in the clipboard's HTML Format (CF_HTML): a description header whose
	/// StartHTML/EndHTML/StartFragment/EndFragment give byte offsets (UTF-8) into the whole text.
	/// </summary>
	internal static class HtmlClipboardHelper
	{
		private const string Header =
			"Version:0.9\r\nStartHTML:{0:0000000000}\r\nEndHTML:{1:0000000000}\r\nStartFragment:{2:0000000000}\r\nEndFragment:{3:0000000000}\r\n";
		private const string HtmlStart = "<html><body>\r\n<!--StartFragment-->";
		private const string HtmlEnd = "<!--EndFragment-->\r\n</body></html>";

		public static string PrepareHtmlForClipboard(string html)
		{
			Encoding utf8 = Encoding.UTF8;
			int headerLength = utf8.GetByteCount(string.Format(Header, 0, 0, 0, 0));
			int startHtml = headerLength;
			int startFragment = startHtml + utf8.GetByteCount(HtmlStart);
			int endFragment = startFragment + utf8.GetByteCount(html);
			int endHtml = endFragment + utf8.GetByteCount(HtmlEnd);
			return string.Format(Header, startHtml, endHtml, startFragment, endFragment) + HtmlStart + html + HtmlEnd;
		}
	}
}
