/*
 * Shows a help project's contents tree and index tree side by side, with the raw text of whichever
 * page either tree opens. The constructor builds the layout and wires the trees' events. It then
 * finds the .hhc and .hhk files through ProjectFile and loads them. _currentPage is set by
 * ShowPage and read by the index tree's text drops and by EditPageKeywords. CreatePage writes a
 * page file for a new contents item and then shows it. Save writes both trees back to the files
 * they were loaded from, and OnFormClosing calls it on every close.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using HtmlHelpContentTree;

namespace ContentTreeExample
{
	/// <summary>
	/// Contents tree on the left, index tree in the middle, the opened page's source on the right.
	/// </summary>
	public class MainForm : Form
	{
		/// <summary>
		/// Written to disk by ProjectFile when the folder has no contents or index file. It is an
		/// HTML page with a sitemap comment and one empty list.
		/// </summary>
		private const string EmptySitemap =
			"<!DOCTYPE HTML PUBLIC \"-//IETF//DTD HTML//EN\">\r\n<HTML>\r\n<HEAD>\r\n<!-- Sitemap 1.0 -->\r\n</HEAD>\r\n<BODY>\r\n<UL>\r\n</UL>\r\n</BODY>\r\n</HTML>";

		public readonly HtmlHelpContentTreeControl ContentTree = new HtmlHelpContentTreeControl();
		public readonly HtmlHelpIndexTreeControl IndexTree = new HtmlHelpIndexTreeControl();
		private readonly TextBox _page = new TextBox();
		private readonly ToolStripStatusLabel _status = new ToolStripStatusLabel();
		/// <summary>
		/// The opened page, relative to ContentTree.BasePath. It is empty until a page is shown.
		/// </summary>
		private string _currentPage = string.Empty;

		public MainForm(string folder)
		{
			Text = "Content Tree Example - " + folder;
			ClientSize = new Size(900, 560);

			MenuStrip menu = new MenuStrip();
			ToolStripMenuItem file = new ToolStripMenuItem("&File");
			file.DropDownItems.Add(new ToolStripMenuItem("&Save", null, delegate { Save(); }, Keys.Control | Keys.S));
			file.DropDownItems.Add(new ToolStripMenuItem("Page &Keywords...", null, delegate { EditPageKeywords(); }, Keys.Control | Keys.K));
			file.DropDownItems.Add(new ToolStripMenuItem("E&xit", null, delegate { Close(); }));
			menu.Items.Add(file);

			_page.Multiline = true;
			_page.ReadOnly = true;
			_page.ScrollBars = ScrollBars.Vertical;
			_page.WordWrap = true;
			_page.Dock = DockStyle.Fill;
			_page.Font = new Font(FontFamily.GenericMonospace, 9f);

			ContentTree.Dock = DockStyle.Fill;
			IndexTree.Dock = DockStyle.Fill;
			SplitContainer right = new SplitContainer();
			right.Dock = DockStyle.Fill;
			right.Panel1.Controls.Add(IndexTree);
			// The caption is added after the tree that fills the panel, so it is docked to the top
			// first and the tree fills what is left. The same order puts the menu at the top and
			// the status strip at the bottom below.
			right.Panel1.Controls.Add(Caption("Index"));
			right.Panel2.Controls.Add(_page);
			right.Panel2.Controls.Add(Caption("Page"));
			SplitContainer main = new SplitContainer();
			main.Dock = DockStyle.Fill;
			main.Panel1.Controls.Add(ContentTree);
			main.Panel1.Controls.Add(Caption("Contents"));
			main.Panel2.Controls.Add(right);

			StatusStrip status = new StatusStrip();
			status.Items.Add(_status);
			Controls.Add(main);
			Controls.Add(status);
			Controls.Add(menu);
			MainMenuStrip = menu;
			// The splitter distances are set on Load, once the containers are docked into the
			// form's client area, not while they still have their default size.
			Load += delegate { main.SplitterDistance = 280; right.SplitterDistance = 260; };

			// The sender of each open event is the tree item itself, and its HtmlFile is relative
			// to the project folder.
			ContentTree.OpenHtmlPage += delegate(object sender, EventArgs e) { ShowPage(((TOCItem)sender).HtmlFile); };
			ContentTree.OpenNewHtmlPage += delegate(object sender, EventArgs e) { CreatePage((TOCItem)sender); };
			IndexTree.OpenHtmlPage += delegate(object sender, EventArgs e) { ShowPage(((IndexTopic)sender).HtmlFile); };
			IndexTree.TextDragOver += delegate
			{
				// The index accepts dropped text only while a page is open. It is told which page
				// before each drag-over is handled.
				IndexTree.AllowTextDrop = _currentPage.Length > 0;
				IndexTree.CurrentPage = _currentPage;
			};
			ContentTree.TreeChanged += delegate { _status.Text = "Contents changed"; };
			IndexTree.TreeChanged += delegate { _status.Text = "Index changed"; };

			// ProjectFile may create an empty file here, so a folder without a contents or index
			// file still loads.
			ContentTree.LoadHHC(ProjectFile(folder, "Contents file", ".hhc"));
			IndexTree.LoadHHK(ProjectFile(folder, "Index file", ".hhk"));
			_status.Text = "Loaded " + Path.GetFileName(ContentTree.HHCFile) + " and " + Path.GetFileName(IndexTree.HHKFile);
		}

		private static Label Caption(string text)
		{
			Label l = new Label();
			l.Text = text;
			l.Dock = DockStyle.Top;
			l.Height = 18;
			l.Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold);
			return l;
		}

		/// <summary>
		/// The file the folder's .hhp names under key, else the first file with the extension, else
		/// a new empty one named after the folder.
		/// </summary>
		private static string ProjectFile(string folder, string key, string extension)
		{
			// Every .hhp file in the folder is scanned, and the first line whose text before '='
			// matches the key, ignoring case, wins. For example, "Contents file=toc.hhc" gives
			// folder\toc.hhc. eq > 0 skips lines without '=' and lines that start with it.
			foreach (string hhp in Directory.GetFiles(folder, "*.hhp"))
			{
				foreach (string line in File.ReadAllLines(hhp))
				{
					int eq = line.IndexOf('=');
					if (eq > 0 && line.Substring(0, eq).Trim().Equals(key, StringComparison.OrdinalIgnoreCase))
						return Path.Combine(folder, line.Substring(eq + 1).Trim());
				}
			}
			string[] files = Directory.GetFiles(folder, "*" + extension);
			if (files.Length > 0) return files[0];
			// Named after the folder, so a folder named MyProj gets MyProj.hhc or MyProj.hhk.
			string created = Path.Combine(folder, new DirectoryInfo(folder).Name + extension);
			File.WriteAllText(created, EmptySitemap);
			return created;
		}

		private void ShowPage(string relativeFile)
		{
			string path = Path.Combine(ContentTree.BasePath, relativeFile);
			_currentPage = relativeFile;
			// A missing file shows a marker instead of throwing, and the page still counts as
			// opened.
			_page.Text = File.Exists(path) ? File.ReadAllText(path) : "(missing) " + path;
			_status.Text = "Opened " + relativeFile;
		}

		/// <summary>Writes a new page from the chosen template (or a blank page) with the title.</summary>
		private void CreatePage(TOCItem item)
		{
			string path = Path.Combine(ContentTree.BasePath, item.HtmlFile);
			// The template is used only when it is set and exists. Otherwise a minimal page with
			// empty title and h1 elements is used.
			string html = !string.IsNullOrEmpty(item.Template) && File.Exists(item.Template)
				? File.ReadAllText(item.Template)
				: "<html>\r\n<head><title></title></head>\r\n<body>\r\n<h1></h1>\r\n</body>\r\n</html>";
			// The name is HTML-encoded, so "A & B" is written as "A &amp; B". The lazy,
			// single-line patterns replace the contents of each title and h1 element, even when
			// the contents span lines.
			string title = System.Web.HttpUtility.HtmlEncode(item.Name);
			html = System.Text.RegularExpressions.Regex.Replace(html, "<title>.*?</title>", "<title>" + title + "</title>", System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);
			html = System.Text.RegularExpressions.Regex.Replace(html, "<h1>.*?</h1>", "<h1>" + title + "</h1>", System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);
			// Creates any subfolders named in HtmlFile before the page is written.
			Directory.CreateDirectory(Path.GetDirectoryName(path));
			File.WriteAllText(path, html);
			ShowPage(item.HtmlFile);
		}

		/// <summary>Edits the keywords of the opened page as a comma separated list.</summary>
		private void EditPageKeywords()
		{
			// With no page opened there are no keywords to edit.
			if (_currentPage.Length == 0) return;
			List<string> old = IndexTree.GetPageIndexEntries(_currentPage);
			// The box is prefilled with the current keywords joined by ", ". A null answer means
			// the user cancelled.
			string answer = lorbetec.InputBox.Show("Keywords of " + _currentPage + " (comma separated):", "Page Keywords",
				string.Join(", ", old.ToArray()), "Keywords", lorbetec.InputBoxIcon.Question);
			if (answer == null) return;
			List<string> now = new List<string>();
			foreach (string k in answer.Split(','))
				if (k.Trim().Length > 0) now.Add(k.Trim());
			// Only the differences are passed on: old "a, b" and answer "b, c" remove [a] and add
			// [c]. The comparison is case-sensitive, and empty pieces between commas are dropped.
			IndexTree.UpdateKeywords(old.FindAll(k => !now.Contains(k)), now.FindAll(k => !old.Contains(k)), _currentPage);
		}

		public void Save()
		{
			ContentTree.WriteHHC(ContentTree.HHCFile);
			IndexTree.WriteHHK(IndexTree.HHKFile);
			_status.Text = "Saved";
		}

		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			// Saves without asking, before the base handler raises FormClosing.
			Save();
			base.OnFormClosing(e);
		}
	}
}
