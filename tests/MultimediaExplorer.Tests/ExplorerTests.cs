/*
 * Drives the explorer control end to end on a temporary project of two folders and five files,
 * which the constructor builds and Dispose deletes for each test. Input goes through the TreeInput
 * helpers, which call the tree's protected handlers. Menu finds a row with Find and At,
 * right-clicks it and returns the item. Modal dialogs block inside the click or key call, so
 * Answer arms a timer beforehand that answers from inside their message loop. Disk watcher changes
 * reach the tree later, so tests poll with WaitFor.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.NodeControls;
using ARMSoft.FlexibleTreeView.Nodes;
using MultimediaExplorer;
using Xunit;
using static TestInput.TreeInput;

namespace MultimediaExplorer.Tests
{
	/// <summary>
	/// The explorer's jobs on a project folder, hosted on a form as examples/ExplorerExample hosts it:
	/// clicks and keys go through the tree, the context menu items are clicked, dialogs are answered
	/// by a timer. Trash and layout file lie under the test's own XDG folders.
	/// </summary>
	public class ExplorerTests : IDisposable
	{
		/// <summary>
		/// Random folder under the temp path that holds the project and both XDG folders, so one
		/// recursive delete in Dispose removes everything a test wrote, trash included.
		/// </summary>
		readonly string _base = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		readonly string _dir;
		/// <summary>
		/// Row finds rows by moving the mouse down to ClientSize.Height, so the tree needs a real
		/// size; the docked control fills this 600 by 500 client area.
		/// </summary>
		readonly Form _host = new Form { ClientSize = new Size(600, 500) };
		/// <summary>
		/// Not readonly: Open replaces it when a test reloads the control, and Tree always reads
		/// the current one.
		/// </summary>
		MultimediaExplorerControl _ex;

		public ExplorerTests()
		{
			_dir = Path.Combine(_base, "proj");
			// Both variables are process-wide and set before the control is created; the trash is
			// then expected under data/Trash and the layout file under config.
			Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(_base, "data"));
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_base, "config"));
			Directory.CreateDirectory(Path.Combine(_dir, "images"));
			Directory.CreateDirectory(Path.Combine(_dir, "pages"));
			File.WriteAllText(Path.Combine(_dir, "intro.htm"), "<html><body><h1>Intro</h1></body></html>");
			File.WriteAllText(Path.Combine(_dir, "notes.txt"), "notes");
			File.WriteAllText(Path.Combine(_dir, "help.hhp"), "[OPTIONS]");
			// 5000 bytes is expected to show as "4 Kb": 5000 / 1024 is about 4.88, shown without
			// rounding up.
			File.WriteAllBytes(Path.Combine(_dir, "data.zip"), new byte[5000]);
			// The make and model in this file, and its 60 by 40 size, are what the EXIF test reads
			// back.
			File.WriteAllBytes(Path.Combine(_dir, "images", "photo.jpg"), JpegWithExif("Acme", "X100"));
			_ex = Open();
		}

		public void Dispose()
		{
			_host.Dispose();
			Directory.Delete(_base, true);
		}

		/// <summary>
		/// Clearing the host first lets a second call swap in a fresh control; it is shown before
		/// RootFolder and Initialize, and DoEvents runs queued messages before a test looks at the
		/// tree.
		/// </summary>
		MultimediaExplorerControl Open()
		{
			MultimediaExplorerControl ex = new MultimediaExplorerControl { Dock = DockStyle.Fill };
			_host.Controls.Clear();
			_host.Controls.Add(ex);
			_host.Show();
			ex.RootFolder = _dir;
			ex.Initialize();
			Application.DoEvents();
			return ex;
		}

		FlexibleTreeView Tree { get { return _ex.Tree; } }

		/// <summary>
		/// Returns null when no loaded node has the text, which tests use to check that a row has
		/// gone.
		/// </summary>
		Node Find(string text) { return Tree.Root.AllNodes.FirstOrDefault(n => n.Text == text); }

		static string Names(Node parent) { return string.Join(",", parent.Nodes.Select(n => n.Text)); }

		/// <summary>
		/// Returns a point inside the node's row, 40 pixels plus 16 per level from the left and 6
		/// below the row top; for a level 2 node whose row starts at y 20 that gives (72, 26).
		/// </summary>
		Point At(Node node) { return new Point(40 + node.Level * 16, Row(Tree, node).Top + 6); }

		/// <summary>Right-clicks the node (the context menu opens) and returns the menu item.</summary>
		ToolStripItem Menu(string node, string item)
		{
			// The right click selects the row and opens the menu; the menu is private, so it is
			// read by reflection.
			MouseClick(Tree, MouseButtons.Right, At(Find(node)));
			ContextMenuStrip menu = (ContextMenuStrip)typeof(MultimediaExplorerControl).GetField("contextMenu", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(_ex);
			// Closed at once so no popup stays open; its items are still read or clicked
			// afterwards.
			menu.Close();
			// Ampersands are removed so a mnemonic text such as "&Open" matches "Open"; First
			// throws if no item has the text.
			return menu.Items.Cast<ToolStripItem>().First(i => i.Text.Replace("&", "") == item);
		}

		void Click(string node, string item) { Menu(node, item).PerformClick(); Application.DoEvents(); }

		/// <summary>Answers the next dialog once it shows: the input box with text, the task dialog with a button.</summary>
		static Timer Answer(string button, string text = null)
		{
			// Ticks every 50 ms; the dialog's modal loop keeps pumping messages, so the ticks run
			// while the triggering call is still blocked.
			Timer timer = new Timer { Interval = 50 };
			timer.Tick += delegate
			{
				Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f.Modal);
				if (form == null) return;
				// Disposing stops the timer after its first find, so one Answer handles exactly
				// one dialog; until a modal form is visible it keeps polling.
				timer.Dispose();
				// The text goes into the first TextBox found depth-first in the dialog.
				if (text != null) All(form).OfType<TextBox>().First().Text = text;
				// A null button means the form's accept button; otherwise the button is found by
				// its control Name, searched through all children.
				if (button == null) ((Button)form.AcceptButton).PerformClick();
				else ((Button)form.Controls.Find(button, true)[0]).PerformClick();
			};
			timer.Start();
			// Returned so a test can check Enabled: still true means no dialog ever showed.
			return timer;
		}

		static IEnumerable<Control> All(Control c) { foreach (Control k in c.Controls) { yield return k; foreach (Control d in All(k)) yield return d; } }

		/// <summary>Pumps messages until the tree shows what the disk watcher reported.</summary>
		static void WaitFor(Func<bool> done)
		{
			// Waits up to ten seconds, pumping messages every 20 ms so the tree can update on this
			// thread; the final assert fails the test if the condition never held.
			DateTime end = DateTime.Now.AddSeconds(10);
			while (!done() && DateTime.Now < end) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
			Assert.True(done());
		}

		/// <summary>
		/// Builds a JPEG with an EXIF APP1 segment that holds only the Make and Model tags, laid
		/// out by hand in TIFF form.
		/// </summary>
		static byte[] JpegWithExif(string make, string model)
		{
			MemoryStream jpeg = new MemoryStream();
			using (Bitmap b = new Bitmap(60, 40)) b.Save(jpeg, ImageFormat.Jpeg);
			byte[] m = System.Text.Encoding.ASCII.GetBytes(make + "\0"), n = System.Text.Encoding.ASCII.GetBytes(model + "\0");
			MemoryStream t = new MemoryStream();
			BinaryWriter w = new BinaryWriter(t);
			// TIFF header: little-endian byte order, magic 42, first IFD at offset 8, and that IFD
			// holds 2 entries.
			w.Write(new byte[] { 0x49, 0x49, 42, 0 }); w.Write(8); w.Write((short)2);
			// Make entry: tag 0x10f, type 2 (ASCII), count including the trailing null, value at
			// offset 38 = 8 header + 2 count + 2 * 12 entries + 4 next-IFD offset.
			w.Write((short)0x10f); w.Write((short)2); w.Write(m.Length); w.Write(38);
			// Model entry, tag 0x110; its text follows the make, so after "Acme" plus its null (5
			// bytes) it sits at 43.
			w.Write((short)0x110); w.Write((short)2); w.Write(n.Length); w.Write(38 + m.Length);
			// A zero next-IFD offset ends the directory chain; the two strings follow in the order
			// the offsets assume.
			w.Write(0); w.Write(m); w.Write(n);
			// The offsets above count from the TIFF header, which starts right after this 6-byte
			// Exif prefix.
			byte[] app1 = System.Text.Encoding.ASCII.GetBytes("Exif\0\0").Concat(t.ToArray()).ToArray();
			byte[] all = jpeg.ToArray();
			// The segment goes right after the 2-byte start-of-image marker; its big-endian length
			// counts itself, so 6 + 48 bytes of payload give 56, written as 0x00 0x38.
			return all.Take(2).Concat(new byte[] { 0xFF, 0xE1, (byte)((app1.Length + 2) >> 8), (byte)(app1.Length + 2) }).Concat(app1).Concat(all.Skip(2)).ToArray();
		}

		[Fact]
		public void BrowseListsFoldersFirstAndExpandLoadsAFolder()
		{
			Node root = Tree.Root.Nodes[0];
			Assert.Equal(_dir, root.Text);
			// The root row shows the full path; folders come first, then files, each group in name
			// order.
			Assert.Equal("images,pages,data.zip,help.hhp,intro.htm,notes.txt", Names(root));
			Node images = Find("images");
			// Clicks 10 pixels into the node's level indent rather than on its text, the spot the
			// test expects to expand it.
			MouseClick(Tree, MouseButtons.Left, new Point(10 + images.Level * 16, At(images).Y));
			Assert.True(images.Expanded);
			Assert.Equal("photo.jpg", Names(images));
		}

		[Fact]
		public void FoldersStayFirstInDescendingOrder()
		{
			Tree.Columns["Name"].SortOrder = SortOrder.Descending;
			Assert.Equal("pages,images,notes.txt,intro.htm,help.hhp,data.zip", Names(Tree.Root.Nodes[0]));
		}

		[Fact]
		public void RowsShowIconSizeAndDate()
		{
			Node zip = Find("data.zip");
			Assert.NotNull(((NodeWithImage)zip).Image);
			BaseTextControl size = Tree.NodeControls.OfType<NodeNumeric>().First();
			BaseTextControl date = Tree.NodeControls.OfType<NodeDateTime>().First();
			// GetNodeControlText is not public, so it is called by reflection; a folder row shows
			// an empty size.
			Assert.Equal("4 Kb", Call(Tree, "GetNodeControlText", size, zip));
			Assert.Equal("", Call(Tree, "GetNodeControlText", size, Find("images")));
			// The date uses the current culture's short general format "g".
			Assert.Equal(File.GetLastWriteTime(Path.Combine(_dir, "data.zip")).ToString("g"), Call(Tree, "GetNodeControlText", date, zip));
		}

		[Fact]
		public void ImageRowShowsThumbnailAndExifText()
		{
			Find("images").Expanded = true;
			Node photo = Find("photo.jpg");
			NodeExpandablePanel panel = Tree.NodeControls.OfType<NodeExpandablePanel>().First();
			Size area = (Size)Call(Tree, "GetCustomAreaSize", panel, photo);
			// The custom area must fit the thumbnail and the text: wider than 170 and at least 115
			// high.
			Assert.True(area.Width > 170 && area.Height >= 115);
			string exif = Exif.Instance.GetImageExifInfo(((ImageFileNode)photo).ImageFile);
			// CRLF here is turned into Environment.NewLine, so the expectation matches whatever
			// line break the platform uses.
			Assert.Equal("Equipment manufacturer: Acme\r\nCamera model: X100\r\nWidth: 60\r\nHeight: 40\r\n".Replace("\r\n", Environment.NewLine), exif);
		}

		[Fact]
		public void NewFolderTakesTheFirstFreeName()
		{
			Directory.CreateDirectory(Path.Combine(_dir, "New Folder"));
			// The taken name must appear in the tree before the menu is used.
			WaitFor(() => Find("New Folder") != null);
			// Accepts the name the input box proposes, unchanged.
			Answer(null);
			Click(_dir, "New Folder");
			// With "New Folder" taken, the first free name expected is "New Folder (2)".
			Assert.True(Directory.Exists(Path.Combine(_dir, "New Folder (2)")));
			WaitFor(() => Find("New Folder (2)") != null);
		}

		[Fact]
		public void DoubleClickOnAPageRaisesOpenHtmlPage()
		{
			object opened = null;
			_ex.OpenHtmlPage += (s, e) => opened = s;
			DoubleClick(Tree, At(Find("intro.htm")));
			Assert.Equal(Path.Combine(_dir, "intro.htm"), opened);
		}

		[Fact]
		public void OpenIsOfferedForFilesButNotForTheHelpProject()
		{
			Assert.True(Menu("notes.txt", "Open").Enabled);
			// The help project gets Open disabled, while a folder gets no visible Open item.
			Assert.False(Menu("help.hhp", "Open").Enabled);
			Assert.False(Menu("images", "Open").Visible);
		}

		[Fact]
		public void PreviewShowsThePageInThePopup()
		{
			Click("intro.htm", "Preview");
			// The popup is private: the ContextPopup field holds a container whose control sits in
			// the drop-down, reached through Parent.
			ToolStripDropDown popup = (ToolStripDropDown)((ControlContainer)typeof(MultimediaExplorerControl).GetField("ContextPopup", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(_ex)).Control.Parent;
			Assert.True(popup.Visible);
			quavitra.HtmlEditorControl editor = All(popup).OfType<quavitra.HtmlEditorControl>().First();
			Assert.Equal(Path.Combine(_dir, "intro.htm"), editor.FileName);
			popup.Close();
		}

		[Fact]
		public void CopyPastedIntoItsFolderIsNamedCopyOf()
		{
			Click("notes.txt", "Copy");
			Click(_dir, "Paste");
			// Pasting into the source folder keeps the original: the first copy is "Copy of", the
			// second "Copy (2) of".
			Click(_dir, "Paste");
			Assert.True(File.Exists(Path.Combine(_dir, "Copy of notes.txt")));
			Assert.True(File.Exists(Path.Combine(_dir, "Copy (2) of notes.txt")));
			WaitFor(() => Find("Copy (2) of notes.txt") != null);
		}

		[Fact]
		public void CutAndPasteMovesTheFileAfterTheLinksQuestion()
		{
			Click("notes.txt", "Cut");
			// Paste is hidden on a file row while a cut is pending.
			Assert.False(Menu("notes.txt", "Paste").Visible);
			// Answers No to the links question the move raises.
			Answer("No");
			Click("pages", "Paste");
			Assert.True(File.Exists(Path.Combine(_dir, "pages", "notes.txt")));
			WaitFor(() => Find("notes.txt") == null);
		}

		[Fact]
		public void DeleteMovesToTheTrash()
		{
			object deleted = null;
			_ex.FileDeleted += (s, e) => deleted = s;
			Answer("Yes");
			Click("notes.txt", "Delete");
			// The trash lives under XDG_DATA_HOME: content under files, and a .trashinfo record
			// per item under info holding the original path.
			string trash = Path.Combine(_base, "data", "Trash");
			Assert.Equal("notes", File.ReadAllText(Path.Combine(trash, "files", "notes.txt")));
			Assert.Contains("Path=" + Path.Combine(_dir, "notes.txt"), File.ReadAllText(Path.Combine(trash, "info", "notes.txt.trashinfo")));
			Assert.Equal(Path.Combine(_dir, "notes.txt"), deleted);
			WaitFor(() => Find("notes.txt") == null);
			Answer("Yes");
			Click("pages", "Delete");
			Assert.True(Directory.Exists(Path.Combine(trash, "files", "pages")));
		}

		[Fact]
		public void RenamingAPageAsksToUpdateLinksAndRaisesFileMoved()
		{
			bool moved = false;
			_ex.FileMoved += delegate { moved = true; };
			MouseClick(Tree, MouseButtons.Left, At(Find("intro.htm")));
			// First answer: types the new name into the input box that F2 opens, then accepts it.
			Answer(null, "welcome.htm");
			// The second answer, for the links question, is armed 400 ms later so it cannot catch
			// the input box, which the first timer answers within about 50 ms.
			Timer next = new Timer { Interval = 400 };
			next.Tick += delegate { next.Dispose(); Answer("Yes"); };
			next.Start();
			Key(Tree, Keys.F2);
			Assert.True(moved);
			Assert.Equal(Path.Combine(_dir, "intro.htm"), _ex.OldFileName);
			Assert.Equal(Path.Combine(_dir, "welcome.htm"), _ex.NewFileName);
			WaitFor(() => Find("welcome.htm") != null && Find("intro.htm") == null);
		}

		[Fact]
		public void DraggingAFileOntoAFolderMovesIt()
		{
			Node notes = Find("notes.txt");
			Answer("No");
			Drop(Tree, DragData(Tree, notes), Find("images"), eDropPosition.Inside, DragDropEffects.Move | DragDropEffects.Copy);
			Assert.True(File.Exists(Path.Combine(_dir, "images", "notes.txt")));
			// A file row takes no drop: the effect is None, and Drop then sends DragLeave instead
			// of a drop.
			Assert.Equal(DragDropEffects.None, Drop(Tree, DragData(Tree, Find("data.zip")), Find("help.hhp"), eDropPosition.Inside, DragDropEffects.Move | DragDropEffects.Copy));

			// Onto its own folder: no replace question, and the file stays.
			Find("images").Expanded = true;
			Timer replace = Answer("No");
			Drop(Tree, DragData(Tree, Find("photo.jpg")), Find("images"), eDropPosition.Inside, DragDropEffects.Move | DragDropEffects.Copy);
			// Still enabled means the timer never found a dialog to answer.
			Assert.True(replace.Enabled);
			replace.Dispose();
			Assert.True(File.Exists(Path.Combine(_dir, "images", "photo.jpg")));
		}

		[Fact]
		public void LayoutIsSavedAndLoaded()
		{
			Tree.Columns["Size"].Visible = true;
			Tree.Columns["Name"].Width = 222;
			// Saved under the test's config folder; Open then builds a new control that must read
			// it back.
			_ex.SaveLayout();
			_ex = Open();
			Assert.True(Tree.Columns["Size"].Visible);
			Assert.Equal(222, Tree.Columns["Name"].Width);
		}

		[Fact]
		public void TreeFollowsChangesOnDisk()
		{
			// Each change must show in the tree before the next one is made.
			File.WriteAllText(Path.Combine(_dir, "new.txt"), "x");
			WaitFor(() => Find("new.txt") != null);
			File.Move(Path.Combine(_dir, "data.zip"), Path.Combine(_dir, "archive.zip"));
			WaitFor(() => Find("archive.zip") != null && Find("data.zip") == null);
			File.Delete(Path.Combine(_dir, "new.txt"));
			WaitFor(() => Find("new.txt") == null);
			Directory.Move(Path.Combine(_dir, "images"), Path.Combine(_dir, "pages", "images"));
			WaitFor(() => Find("images") != null && Find("images").Parent == Find("pages"));
			Directory.Move(Path.Combine(_dir, "pages"), Path.Combine(_dir, "docs"));
			WaitFor(() => Find("docs") != null);
			Find("docs").Expanded = true;
			Assert.Equal("images", Names(Find("docs")));
		}

		[Fact]
		public void AFileOpenInTheHostCannotBeCutDeletedOrRenamed()
		{
			string open = Path.Combine(_dir, "intro.htm");
			// The control raises QueryFileOpened with a path as sender and reads
			// IsSelectedFileOpened back; this handler answers true only for intro.htm.
			_ex.QueryFileOpened += (s, e) => _ex.IsSelectedFileOpened = (string)s == open;
			Assert.False(Menu("intro.htm", "Cut").Enabled);
			Assert.False(Menu("intro.htm", "Delete").Enabled);
			Assert.False(Menu("intro.htm", "Rename").Enabled);
			Assert.True(Menu("intro.htm", "Copy").Enabled);
			Assert.True(Menu("notes.txt", "Delete").Enabled);
		}
	}
}
