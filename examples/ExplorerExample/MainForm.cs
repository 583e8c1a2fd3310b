/*
 * Hosts the explorer control over one folder and acts as an editor with at most one page open. The
 * page comes from OpenHtmlPage, and it is used to answer the control's QueryFileOpened and
 * QueryFolderUsed questions through IsSelectedFileOpened and IsSelectedFolderUsed. FileMoved keeps
 * the page name up to date. The View menu toggles the Type, Size and ModifyDate columns of
 * Explorer.Tree, and its check marks are refreshed each time it opens.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using MultimediaExplorer;

namespace ExplorerExample
{
	/// <summary>
	/// Hosts the explorer control for one folder, as a help editor hosts it: a page it opens counts as
	/// open in the editor (so it may not be cut, deleted or renamed), the control's events show in the
	/// status bar, and the column layout is saved on close.
	/// </summary>
	public class MainForm : Form
	{
		public readonly MultimediaExplorerControl Explorer = new MultimediaExplorerControl();
		private readonly ToolStripStatusLabel _status = new ToolStripStatusLabel();
		private string _openedPage = string.Empty;

		public MainForm(string folder)
		{
			Text = "Explorer Example - " + folder;
			ClientSize = new Size(560, 520);

			MenuStrip menu = new MenuStrip();
			ToolStripMenuItem file = new ToolStripMenuItem("&File");
			file.DropDownItems.Add(new ToolStripMenuItem("&Close page", null, delegate { _openedPage = string.Empty; _status.Text = "No page open"; }));
			file.DropDownItems.Add(new ToolStripMenuItem("E&xit", null, delegate { Close(); }));
			ToolStripMenuItem view = new ToolStripMenuItem("&View");
			foreach (string column in new[] { "Type", "Size", "ModifyDate" })
			{
				// Each click handler captures its own copy of the column key. Some compilers treat
				// the foreach variable as one variable shared by all iterations.
				string name = column;
				ToolStripMenuItem item = new ToolStripMenuItem(name == "ModifyDate" ? "Date Modified" : name);
				item.Click += delegate { Explorer.Tree.Columns[name].Visible = !Explorer.Tree.Columns[name].Visible; };
				view.DropDownItems.Add(item);
			}
			view.DropDownOpening += delegate
			{
				foreach (ToolStripMenuItem item in view.DropDownItems)
					item.Checked = Explorer.Tree.Columns[item.Text == "Date Modified" ? "ModifyDate" : item.Text].Visible;
			};
			menu.Items.Add(file);
			menu.Items.Add(view);

			StatusStrip status = new StatusStrip();
			status.Items.Add(_status);
			Explorer.Dock = DockStyle.Fill;
			Controls.Add(Explorer);
			Controls.Add(status);
			Controls.Add(menu);
			MainMenuStrip = menu;

			Explorer.OpenHtmlPage += delegate(object sender, EventArgs e)
			{
				_openedPage = (string)sender;
				_status.Text = "Page opened: " + _openedPage;
			};
			Explorer.QueryFileOpened += delegate(object sender, EventArgs e)
			{
				// The selected file counts as opened only on an exact, case-sensitive match with
				// the remembered page.
				Explorer.IsSelectedFileOpened = string.Equals((string)sender, _openedPage, StringComparison.Ordinal);
			};
			Explorer.QueryFolderUsed += delegate(object sender, EventArgs e)
			{
				// The separator is appended so that a folder "help\img" does not count as used by
				// the page "help\images\a.htm".
				Explorer.IsSelectedFolderUsed = _openedPage.StartsWith((string)sender + Path.DirectorySeparatorChar, StringComparison.Ordinal);
			};
			Explorer.FileMoved += delegate
			{
				_status.Text = "Moved " + Explorer.OldFileName + " to " + Explorer.NewFileName + " (links to update)";
				// Follows a move of the opened page, so later queries use its new name.
				if (_openedPage == Explorer.OldFileName) _openedPage = Explorer.NewFileName;
			};
			Explorer.FileDeleted += delegate(object sender, EventArgs e) { _status.Text = "Moved to the trash: " + sender; };

			Explorer.RootFolder = folder;
			Explorer.Initialize();
			Explorer.PrepareTreeviews(Explorer);
			_status.Text = "Browsing " + folder;
			FormClosing += delegate { Explorer.SaveLayout(); };
		}
	}
}
