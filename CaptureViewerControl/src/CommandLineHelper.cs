/*
 * Holds one static, settable string shared process-wide that defaults to "html".
 */
namespace CaptureViewerControl
{
	class CommandLineHelper
	{
		private static string _Text = "html";

		public static string Text
		{
			get { return CommandLineHelper._Text; }
			set { CommandLineHelper._Text = value; }
		}
	}
}
