using System;
using System.IO;
using System.Windows.Forms;

namespace ContentTreeExample
{
	/// <summary>
	/// Example host of the HtmlHelpContentTree controls: ContentTreeExample.exe FOLDER opens the
	/// help project in FOLDER (its .hhc and .hhk) and saves both on close.
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static int Main(string[] args)
		{
			Application.EnableVisualStyles();
			string folder = args.Length > 0 ? Path.GetFullPath(args[0]) : Environment.CurrentDirectory;
			if (!Directory.Exists(folder))
			{
				Console.Error.WriteLine("usage: ContentTreeExample.exe HELP_PROJECT_FOLDER");
				return 1;
			}
			Application.Run(new MainForm(folder));
			return 0;
		}
	}
}
