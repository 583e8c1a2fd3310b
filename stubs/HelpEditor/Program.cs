// Stand-in for the BrireRen Help Editor, the full version that the installer (BrireRenCustomAction) belongs to. It
// does only what the Access add-in (hgaddin2, zalnolor) asks of it, through HHPEditor:
//   HelpEditor.exe onlycreatenewhelpproject:"<name>"  the user picks a folder, a new help project
//       <name>.hhp (with .hhc, .hhk, .hproj) is created there and its full path is written to
//       standard output; nothing when the user cancels.
//   HelpEditor.exe <project.hhp>  a plain window naming the project, its title and topic files.
using System;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using HHPEditor;

namespace HelpEditor
{
	static class Program
	{
		private const string CreateArgument = "onlycreatenewhelpproject:";

		[STAThread]
		static int Main(string[] args)
		{
			if (args.Length != 1)
			{
				Console.Error.WriteLine("Help Editor stand-in: HelpEditor.exe onlycreatenewhelpproject:\"<name>\" | <project.hhp>");
				return 1;
			}
			Application.EnableVisualStyles();
			if (args[0].StartsWith(CreateArgument, StringComparison.OrdinalIgnoreCase))
				return CreateProject(args[0].Substring(CreateArgument.Length).Trim('"'));
			return ShowProject(Path.GetFullPath(args[0]));
		}

		private static int CreateProject(string name)
		{
			using (FolderBrowserDialog dialog = new FolderBrowserDialog())
			{
				dialog.Description = "Folder of the new help project " + name + ".hhp";
				if (dialog.ShowDialog() != DialogResult.OK) return 0;
				string hhpFile = Path.Combine(dialog.SelectedPath, name + ".hhp");
				// The .hhp template is a resource of HHPEditor; CreateNewHelpProjectFile takes it as a file.
				string template = Path.GetTempFileName();
				File.WriteAllText(template, new ResourceManager("HHPEditor.Properties.Resources", typeof(HHPCreator).Assembly).GetString("HhpTemplate"));
				HHPCreator creator = new HHPCreator(hhpFile);
				creator.Title = name;
				bool ok = creator.CreateNewHelpProjectFile(template);
				File.Delete(template);
				// The add-in takes all of standard output as the path: no line end.
				if (ok) Console.Write(hhpFile);
				return ok ? 0 : 1;
			}
		}

		private static int ShowProject(string hhpFile)
		{
			HHP hhp = new HHPReader().Read(hhpFile);
			if (hhp == null) return 1;
			TextBox text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill };
			text.Text = "Project: " + hhpFile + Environment.NewLine + "Title: " + hhp.Options.Title + Environment.NewLine
				+ "Topic files:" + Environment.NewLine + "  " + string.Join(Environment.NewLine + "  ", hhp.Files);
			Form form = new Form { Text = Path.GetFileName(hhpFile) + " - Help Editor", Size = new Size(600, 400) };
			form.Controls.Add(text);
			Application.Run(form);
			return 0;
		}
	}
}
