// Stand-in for rundll32.exe with "shell32.dll,OpenAs_RunDLL <file>", the shell's "Open with" dialog:
// it lists the desktop's applications (the .desktop files under the XDG data folders), or takes a
// command, and starts the chosen one with the file. Any other entry point is refused.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace rundll32
{
	static class Program
	{
		[STAThread]
		static int Main(string[] args)
		{
			// The caller passes the file unquoted: everything after the entry point is the file.
			string entry = args.Length > 0 ? args[0] : string.Empty;
			// Joining the arguments with single spaces loses repeated spaces and quotes in the
			// file name; rundll32 hands the entry point the rest of its command line as typed.
			string file = string.Join(" ", args.Skip(1));
			if (!entry.Equals("shell32.dll,OpenAs_RunDLL", StringComparison.OrdinalIgnoreCase) || file.Length == 0)
			{
				// rundll32 on Windows reports an entry point it cannot find in a message box, not
				// on standard error.
				Console.Error.WriteLine("rundll32 stand-in: only shell32.dll,OpenAs_RunDLL <file> is known");
				return 1;
			}
			Application.EnableVisualStyles();
			using (OpenWithForm form = new OpenWithForm(file))
			{
				if (form.ShowDialog() != DialogResult.OK) return 0;
				Process.Start(new ProcessStartInfo(form.Program, form.Arguments) { UseShellExecute = false });
			}
			return 0;
		}
	}

	/// <summary>One application of the desktop: its name and its Exec line.</summary>
	class DesktopApp
	{
		public string Name, Exec;
		public override string ToString() { return Name; }

		public static List<DesktopApp> Read()
		{
			List<string> dirs = new List<string>();
			string home = Environment.GetEnvironmentVariable("XDG_DATA_HOME");
			dirs.Add(string.IsNullOrEmpty(home) ? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".local/share") : home);
			dirs.AddRange((Environment.GetEnvironmentVariable("XDG_DATA_DIRS") ?? "/usr/local/share:/usr/share").Split(':'));
			Dictionary<string, DesktopApp> apps = new Dictionary<string, DesktopApp>();
			foreach (string dir in dirs)
			{
				string folder = Path.Combine(dir, "applications");
				if (!Directory.Exists(folder)) continue;
				foreach (string f in Directory.GetFiles(folder, "*.desktop"))
				{
					if (apps.ContainsKey(Path.GetFileName(f))) continue;
					DesktopApp app = new DesktopApp();
					bool hidden = false, entry = false;
					foreach (string line in File.ReadAllLines(f))
					{
						if (line.StartsWith("[")) { entry = line == "[Desktop Entry]"; continue; }
						if (!entry) continue;
						if (line.StartsWith("Name=") && app.Name == null) app.Name = line.Substring(5);
						else if (line.StartsWith("Exec=")) app.Exec = line.Substring(5);
						else if (line == "NoDisplay=true" || line == "Hidden=true") hidden = true;
					}
					if (!hidden && app.Name != null && app.Exec != null) apps[Path.GetFileName(f)] = app;
				}
			}
			return apps.Values.OrderBy(a => a.Name, StringComparer.CurrentCultureIgnoreCase).ToList();
		}
	}

	class OpenWithForm : Form
	{
		private readonly ListBox _apps = new ListBox { Name = "apps", Dock = DockStyle.Fill, IntegralHeight = false };
		private readonly TextBox _command = new TextBox { Name = "command", Dock = DockStyle.Fill };
		private readonly string _file;

		/// <summary>The program to start and its arguments, the file put where the Exec line's field
		/// code stands (%f %F %u %U) or at the end.</summary>
		public string Program { get; private set; }
		public string Arguments { get; private set; }

		public OpenWithForm(string file)
		{
			_file = file;
			Text = "Open with";
			ClientSize = new Size(380, 340);
			StartPosition = FormStartPosition.CenterScreen;
			MinimizeBox = MaximizeBox = false;

			Label prompt = new Label { Dock = DockStyle.Top, Height = 36, Padding = new Padding(6),
				Text = "Choose the program to open " + Path.GetFileName(file) + ":" };
			_apps.Items.AddRange(DesktopApp.Read().ToArray());
			_apps.SelectedIndexChanged += delegate { if (_apps.SelectedItem != null) _command.Text = ((DesktopApp)_apps.SelectedItem).Exec; };
			_apps.DoubleClick += delegate { if (_apps.SelectedItem != null) Accept(); };

			TableLayoutPanel bottom = new TableLayoutPanel { Dock = DockStyle.Bottom, Height = 66, ColumnCount = 3, Padding = new Padding(6) };
			bottom.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
			bottom.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
			bottom.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
			bottom.Controls.Add(new Label { Text = "Command:", AutoSize = true, Anchor = AnchorStyles.Left }, 0, 0);
			bottom.Controls.Add(_command, 1, 0);
			bottom.SetColumnSpan(_command, 2);
			Button ok = new Button { Name = "OK", Text = "OK" };
			Button cancel = new Button { Name = "Cancel", Text = "Cancel", DialogResult = DialogResult.Cancel };
			ok.Click += delegate { Accept(); };
			FlowLayoutPanel buttons = new FlowLayoutPanel { FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Anchor = AnchorStyles.Right };
			buttons.Controls.Add(cancel);
			buttons.Controls.Add(ok);
			bottom.Controls.Add(buttons, 0, 1);
			bottom.SetColumnSpan(buttons, 3);

			Panel list = new Panel { Dock = DockStyle.Fill, Padding = new Padding(6, 0, 6, 0) };
			list.Controls.Add(_apps);
			Controls.Add(list);
			Controls.Add(bottom);
			Controls.Add(prompt);
			AcceptButton = ok;
			CancelButton = cancel;
		}

		private void Accept()
		{
			string command = _command.Text.Trim();
			if (command.Length == 0) return;
			string quoted = "\"" + _file.Replace("\"", "\\\"") + "\"";
			bool placed = false;
			foreach (string code in new[] { "%f", "%F", "%u", "%U" })
				if (command.Contains(code)) { command = command.Replace(code, placed ? "" : quoted); placed = true; }
			foreach (string code in new[] { "%i", "%c", "%k" }) command = command.Replace(code, "");
			if (!placed) command += " " + quoted;
			int space = command.StartsWith("\"") ? command.IndexOf('"', 1) + 1 : command.IndexOf(' ');
			if (space == 0 || space >= command.Length) space = -1;
			Program = (space < 0 ? command : command.Substring(0, space)).Trim('"');
			Arguments = space < 0 ? string.Empty : command.Substring(space + 1).Trim();
			DialogResult = DialogResult.OK;
		}
	}
}
