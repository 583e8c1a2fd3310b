using System;
using System.IO;
using System.Windows.Forms;

namespace ExplorerExample
{
	static class Program
	{
		/// <summary>ExplorerExample.exe [folder]: browses the folder (default: the current one).</summary>
		[STAThread]
		static void Main(string[] args)
		{
			string folder = Path.GetFullPath(args.Length > 0 ? args[0] : Environment.CurrentDirectory);
			if (!Directory.Exists(folder))
			{
				MessageBox.Show("No such folder: " + folder, "Explorer Example");
				return;
			}
			// As rundll32.exe lies on the Windows path, its stand-in lies next to this program.
			Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
			Application.EnableVisualStyles();
			Application.Run(new MainForm(folder));
		}
	}
}
