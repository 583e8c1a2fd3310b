/*
 * Tests the content-tree and index-tree controls and the parsers behind them. The constructor
 * writes a sample .hhc, a sample .hhk and a page template into a new temp folder, hosts both
 * controls on a shown form and loads both files, so each test starts from the same trees. Dispose
 * closes the form and deletes the folder. Parser tests compare flattened strings built by Toc and
 * Index. Control tests drive clicks, keys and drag-drop through helpers imported statically from
 * TestInput.TreeInput, and they answer dialogs with timers armed before the action that opens
 * them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Data.Nodes;
using ARMSoft.FlexibleTreeView.Nodes;
using HtmlHelpContentTree;
using Xunit;
using static TestInput.TreeInput;

namespace HtmlHelpContentTree.Tests
{
	/// <summary>
	/// The .hhc/.hhk round trips and the jobs of both tree controls, hosted on a form as
	/// examples/ContentTreeExample hosts them; dialogs are answered by a timer.
	/// </summary>
	public class TreeTests : IDisposable
	{
		/// <summary>
		/// Props is the site-properties object that the parsers return unchanged as the file
		/// header.
		/// </summary>
		const string Head = "<!DOCTYPE HTML PUBLIC \"-//IETF//DTD HTML//EN\">\r\n<HTML>\r\n<HEAD>\r\n<!-- Sitemap 1.0 -->\r\n</HEAD><BODY>\r\n";
		const string Props = "<OBJECT type=\"text/site properties\">\r\n\t<param name=\"Window Styles\" value=\"0x800025\">\r\n</OBJECT>";
		/// <summary>
		/// The contents file covers a first entry with two children, &amp;amp; in a name, a
		/// fragment in a link, an information type, an image number, and a merge entry without a
		/// name.
		/// </summary>
		const string Hhc = Head + Props + "\r\n<UL>\r\n"
			+ "<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"Intro &amp; more\"><param name=\"Local\" value=\"intro.htm\"><param name=\"ImageNumber\" value=\"1\"></OBJECT>\r\n"
			+ "<UL>\r\n<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"Setup\"><param name=\"Local\" value=\"setup.htm#top\"><param name=\"Type\" value=\"Beginner\"></OBJECT>\r\n"
			+ "<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"Details\"><param name=\"Local\" value=\"details.htm\"></OBJECT>\r\n</UL>\r\n"
			+ "<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"Usage\"><param name=\"Local\" value=\"usage.htm\"></OBJECT>\r\n"
			+ "<LI> <OBJECT type=\"text/sitemap\"><param name=\"Merge\" value=\"other.chm::/other.hhc\"></OBJECT>\r\n"
			+ "</UL>\r\n</BODY></HTML>";
		/// <summary>
		/// The first Name of an entry is its keyword, and each later Name pairs with the next Local
		/// as a topic. An entry with a single Name uses it as both keyword and topic title, as the
		/// expected strings show.
		/// </summary>
		const string Hhk = Head + Props + "\r\n<UL>\r\n"
			+ "<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"setup\"><param name=\"Local\" value=\"setup.htm\"></OBJECT>\r\n"
			+ "<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"install\"><param name=\"Name\" value=\"Setup\"><param name=\"Local\" value=\"setup.htm\"><param name=\"Name\" value=\"FAQ\"><param name=\"Local\" value=\"faq.htm\"></OBJECT>\r\n"
			+ "<UL>\r\n<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"details\"><param name=\"Local\" value=\"details.htm\"></OBJECT>\r\n</UL>\r\n"
			+ "<LI> <OBJECT type=\"text/sitemap\"><param name=\"Name\" value=\"intro\"><param name=\"Local\" value=\"intro.htm\"></OBJECT>\r\n"
			+ "</UL>\r\n</BODY></HTML>";

		/// <summary>
		/// These fields are created anew for every test, since xUnit builds a new instance of the
		/// class for each test method.
		/// </summary>
		readonly string _dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		readonly Form _host = new Form();
		readonly HtmlHelpContentTreeControl _toc = new HtmlHelpContentTreeControl();
		readonly HtmlHelpIndexTreeControl _index = new HtmlHelpIndexTreeControl();

		public TreeTests()
		{
			Directory.CreateDirectory(Path.Combine(_dir, "templates"));
			File.WriteAllText(Path.Combine(_dir, "help.hhc"), Hhc);
			File.WriteAllText(Path.Combine(_dir, "help.hhk"), Hhk);
			File.WriteAllText(Path.Combine(_dir, "templates", "topic.htm"), "<html><head><title>T</title></head><body></body></html>");
			// Real bounds on a shown form give the row rectangles and mouse points used by the
			// click and drag tests visible nodes to land on.
			_toc.SetBounds(0, 0, 200, 300);
			_index.SetBounds(200, 0, 200, 300);
			_host.Controls.AddRange(new Control[] { _toc, _index });
			_host.Show();
			_toc.LoadHHC(Path.Combine(_dir, "help.hhc"));
			_index.LoadHHK(Path.Combine(_dir, "help.hhk"));
			Application.DoEvents();
		}

		public void Dispose()
		{
			_host.Dispose();
			Directory.Delete(_dir, true);
		}

		/// <summary>
		/// Flattens each item to ParentId:Name:Local:MergeLink:InfoTypes:ImageNumber and joins the
		/// items with |, so one comparison checks order, nesting and every field. Top-level items
		/// show an empty parent.
		/// </summary>
		static string Toc(List<TOCItem> items)
		{
			return string.Join("|", items.Select(t => t.ParentId + ":" + t.Name + ":" + t.Local + ":" + (t.MergeItem == null ? "" : t.MergeItem.MergeLink)
				+ ":" + string.Join(",", t.InfoTypeStrings) + ":" + t.ImageNumber));
		}

		/// <summary>
		/// Flattens each keyword to ParentId:KeyWord=Title&gt;File with the topics comma-separated,
		/// so the order of topics is compared too.
		/// </summary>
		static string Index(List<IndexItem> items)
		{
			return string.Join("|", items.Select(i => i.ParentId + ":" + i.KeyWord + "=" + string.Join(",", i.Topics.Select(t => t.Title + ">" + t.HtmlFile))));
		}

		/// <summary>Answers the next dialog of type T once it shows.</summary>
		static void Answer<T>(Action<T> act, Func<T, bool> which = null) where T : Form
		{
			Timer timer = new Timer { Interval = 50 };
			timer.Tick += delegate
			{
				// The optional which filter narrows the match beyond the type. The timer is
				// disposed at the first match so act runs only once, and the dialog closes only
				// through whatever act clicks.
				T form = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible && (which == null || which(f)));
				if (form == null) return;
				timer.Dispose();
				act(form);
			};
			timer.Start();
		}

		static void Click(Form form, string button)
		{
			((Button)form.Controls.Find(button, true)[0]).PerformClick();
		}

		/// <summary>Answers the delete question (the task dialog) with Yes.</summary>
		static void AnswerYes()
		{
			// The question dialog is recognised as any visible form holding a control named Yes,
			// since its type is not named here.
			Answer<Form>(f => Click(f, "Yes"), f => f.Controls.Find("Yes", true).Length > 0);
		}

		static Node Find(FlexibleTreeView tree, string text)
		{
			// Searches nodes at every depth and returns the first with this text, so texts used in
			// the tests must be unique; First throws if none matches.
			return tree.Root.AllNodes.First(n => n.Text == text);
		}

		[Fact]
		public void HhcRoundTripKeepsNestingMergeItemsAndHeader()
		{
			List<TOCItem> read = HHCParser.ParseHHC(Path.Combine(_dir, "help.hhc"));
			// read[1] is Setup, whose Local carries #top, while HtmlFile gives only the file part.
			Assert.Equal(":Intro & more:intro.htm:::1|0:Setup:setup.htm#top::Beginner:|0:Details:details.htm:::|:Usage:usage.htm:::|:::other.chm::/other.hhc::", Toc(read));
			Assert.Equal("setup.htm", read[1].HtmlFile);

			string saved = Path.Combine(_dir, "saved.hhc");
			// The control writes what it loaded, so parsing the saved file must give the same
			// flattened list. The static Properties then holds the header of the last file parsed.
			_toc.WriteHHC(saved);
			Assert.Equal(Toc(read), Toc(HHCParser.ParseHHC(saved)));
			Assert.Equal(Props, HHCParser.Properties);
		}

		[Fact]
		public void HhkRoundTripKeepsNestingSeveralTopicsAndHeader()
		{
			string header = null;
			List<IndexItem> read = HHKParser.ParseHHK(Path.Combine(_dir, "help.hhk"), ref header);
			// details has ParentId 1, the position of install in the list.
			Assert.Equal(":setup=setup>setup.htm|:install=Setup>setup.htm,FAQ>faq.htm|1:details=details>details.htm|:intro=intro>intro.htm", Index(read));
			Assert.Equal(Props, header);

			string saved = Path.Combine(_dir, "saved.hhk");
			_index.WriteHHK(saved);
			string header2 = null;
			Assert.Equal(Index(read), Index(HHKParser.ParseHHK(saved, ref header2)));
			Assert.Equal(Props, header2);

			// The one-argument ParseHHK overload reads the file back without returning its header.
			HtmlHelpContentTree.Utils.WriteIndexFile(saved, read, header);
			Assert.Equal(Index(read), Index(HHKParser.ParseHHK(saved)));
		}

		[Fact]
		public void CreateIndexItemOnDuplicateAddsThePageOnceAndReturnsNull()
		{
			List<IndexItem> list = HHKParser.ParseHHK(Path.Combine(_dir, "help.hhk"));
			// The keyword match ignores case, so SETUP finds setup, and a full path under the
			// project folder is stored relative to it. The second call names the same page again
			// and adds nothing, so faq.htm appears once, titled faq.
			Assert.Null(HtmlHelpContentTree.Utils.CreateIndexItem("SETUP", Path.Combine(_dir, "faq.htm"), _dir, list, false));
			Assert.Null(HtmlHelpContentTree.Utils.CreateIndexItem("setup", "faq.htm", _dir, list, false));
			Assert.Equal("setup>setup.htm,faq>faq.htm", string.Join(",", list[0].Topics.Select(t => t.Title + ">" + t.HtmlFile)));

			IndexItem item = HtmlHelpContentTree.Utils.CreateIndexItem("new", Path.Combine(_dir, "faq.htm"), _dir, list, false);
			// The new keyword gets Id 4, one past the four entries already in the list (setup,
			// install, details, intro).
			Assert.Equal(4, item.Id);
			Assert.Equal("faq.htm", item.Topics[0].HtmlFile);
		}

		[Fact]
		public void ContentTreeOpensThePageOnDoubleClick()
		{
			TOCItem opened = null;
			_toc.OpenHtmlPage += (s, e) => opened = (TOCItem)s;
			Rectangle row = Row(_toc.ftvContentTree, Find(_toc.ftvContentTree, "Usage"));
			// The point lies inside the Usage row, 40 pixels from its left edge at mid-height. The
			// event's sender is the TOCItem.
			DoubleClick(_toc.ftvContentTree, new Point(row.X + 40, row.Y + row.Height / 2));
			Assert.Equal("usage.htm", opened.HtmlFile);
		}

		[Fact]
		public void ContentTreeAddsANewPageFromATemplate()
		{
			TOCItem created = null;
			_toc.OpenNewHtmlPage += (s, e) => created = (TOCItem)s;
			// The form proposes a file name from the title, with the space turned into an
			// underscore.
			Answer<NewPageForm>(f =>
			{
				f.EditTextTitle = "New Topic";
				Assert.Equal("New_Topic.htm", f.EditTextPage);
				Click(f, "btnOK");
			});
			// AddChildNode(true) on Usage opens the form. The new entry becomes Usage's first
			// child and takes the template from the templates folder.
			new BoundNode(_toc, Find(_toc.ftvContentTree, "Usage")).AddChildNode(true);

			Assert.Equal("New Topic", created.Name);
			Assert.Equal(Path.Combine(_dir, "templates", "topic.htm"), created.Template);
			Assert.Equal("Usage", created.Parent.Name);
			Assert.Equal("New Topic", Find(_toc.ftvContentTree, "Usage").Nodes[0].Text);
		}

		[Fact]
		public void ContentTreeTakesAPageDroppedFromTheProjectFolder()
		{
			// A separate tree named ftvProjectFolder holds a folder node with one page node, whose
			// file exists in the project folder.
			FlexibleTreeView explorer = new FlexibleTreeView { Name = "ftvProjectFolder" };
			Node folder = new Node("help");
			explorer.Nodes.Add(folder);
			Node page = new Node("spare.htm");
			folder.Nodes.Add(page);
			File.WriteAllText(Path.Combine(_dir, "spare.htm"), "<html><body><h1>Spare page</h1></body></html>");

			Drop(_toc.ftvContentTree, DragData(explorer, page), Find(_toc.ftvContentTree, "Details"), eDropPosition.After, DragDropEffects.Copy);

			// Dropping after Details adds the page as the last child of Intro & more. The entry is
			// named after the page's h1 heading and linked to the file name.
			Assert.Equal("Setup,Details,Spare page", string.Join(",", Find(_toc.ftvContentTree, "Intro & more").Nodes.Select(n => n.Text)));
			Assert.Equal("spare.htm", _toc.TOCItems.Single(t => t.Name == "Spare page").Local);
		}

		[Fact]
		public void ContentTreeRenamesWithF2()
		{
			bool edited = false;
			_toc.NodeEdited += (s, e) => edited = true;
			Find(_toc.ftvContentTree, "Usage").Select();
			Answer<NewPageForm>(f => { f.EditTextTitle = "Using it"; Click(f, "btnOK"); });
			// F2 opens NewPageForm for the selected node. TOCItems[3] is Usage (after Intro, Setup
			// and Details), and Nodes[1] is its top-level node.
			Key(_toc.ftvContentTree, Keys.F2);

			Assert.True(edited);
			Assert.Equal("Using it", _toc.TOCItems[3].Name);
			Assert.Equal("Using it", _toc.ftvContentTree.Nodes[1].Text);
		}

		[Fact]
		public void ContentTreeDeletesAnEntryWithItsChildren()
		{
			AnswerYes();
			new BoundNode(_toc, Find(_toc.ftvContentTree, "Intro & more")).DeleteNode();

			// Deleting Intro & more removes its two children too, leaving Usage and the unnamed
			// merge entry, with Ids renumbered to 0 and 1.
			Assert.Equal("Usage,", string.Join(",", _toc.TOCItems.Select(t => t.Name)));
			Assert.Equal(new[] { 0, 1 }, _toc.TOCItems.Select(t => t.Id));
		}

		[Fact]
		public void ContentTreeReordersByDragAndSavesTheNewOrder()
		{
			FlexibleTreeView tree = _toc.ftvContentTree;
			Node usage = Find(tree, "Usage");
			// Dropping Usage before Setup makes it the first child of Intro & more, and the saved
			// file keeps both the new order and the new parent.
			Drop(tree, DragData(tree, usage), Find(tree, "Setup"), eDropPosition.Before, DragDropEffects.Move);

			string saved = Path.Combine(_dir, "saved.hhc");
			_toc.WriteHHC(saved);
			Assert.Equal(":Intro & more|0:Usage|0:Setup|0:Details|:", string.Join("|", HHCParser.ParseHHC(saved).Select(t => t.ParentId + ":" + t.Name)));
		}

		[Fact]
		public void IndexTreeOpensTheTopicChosenAmongSeveral()
		{
			IndexTopic opened = null;
			_index.OpenHtmlPage += (s, e) => opened = (IndexTopic)s;
			Rectangle row = Row(_index.IndexTree, Find(_index.IndexTree, "install"));
			Answer<SelectForm>(f => { ((ListBox)f.Controls.Find("lstTopics", true)[0]).SelectedIndex = 1; Click(f, "btnOK"); });
			// install has two topics, so the double-click shows SelectForm. Choosing index 1 picks
			// FAQ, and faq.htm is opened.
			DoubleClick(_index.IndexTree, new Point(row.X + 20, row.Y + row.Height / 2));

			Assert.Equal("faq.htm", opened.HtmlFile);
		}

		[Fact]
		public void IndexTreeAddsAKeywordBeforeTheClickedOne()
		{
			Answer<KeywordForm>(f =>
			{
				f.Controls.Find("txtKeyword", true)[0].Text = "questions";
				f.AddTopic(Path.Combine(_dir, "faq.htm"));
				Click(f, "btnOK");
			});
			// The new keyword is inserted at top level before intro, the node it was added from.
			new BoundNode(_index, Find(_index.IndexTree, "intro")).AddNewIndexNode();

			Assert.Equal("setup,install,questions,intro", string.Join(",", _index.IndexTree.Nodes.Select(n => n.Text)));
			Assert.Equal("faq.htm", _index.IndexItems.Single(i => i.KeyWord == "questions").Topics.Single().HtmlFile);
		}

		[Fact]
		public void IndexTreeEditsAKeywordWithF2()
		{
			Find(_index.IndexTree, "setup").Select();
			Answer<KeywordForm>(f => { f.Controls.Find("txtKeyword", true)[0].Text = "setting up"; Click(f, "btnOK"); });
			// The edited keyword must change in both the tree node and the item list.
			Key(_index.IndexTree, Keys.F2);

			Assert.Equal("setting up", _index.IndexTree.Nodes[0].Text);
			Assert.Equal("setting up", _index.IndexItems[0].KeyWord);
		}

		[Fact]
		public void IndexTreeDeletesAKeyword()
		{
			AnswerYes();
			// Only top-level nodes are listed, so details, nested under install, does not show
			// here.
			new BoundNode(_index, Find(_index.IndexTree, "setup")).DeleteNode();

			Assert.Equal("install,intro", string.Join(",", _index.IndexTree.Nodes.Select(n => n.Text)));
		}

		[Fact]
		public void IndexTreeSortsAndSavesTheSortedOrder()
		{
			// Top-level keywords come out alphabetical, and each child stays right after its
			// parent: install, details, intro, setup.
			_index.Sort();
			string saved = Path.Combine(_dir, "saved.hhk");
			_index.WriteHHK(saved);
			Assert.Equal("install,details,intro,setup", string.Join(",", HHKParser.ParseHHK(saved).Select(i => i.KeyWord)));
		}

		[Fact]
		public void IndexTreeTakesDroppedTextAsAKeywordOfTheCurrentPage()
		{
			// While the drag is over the tree, the handler allows text drops and sets the current
			// page. The dropped text then becomes a keyword before intro, with usage.htm as its
			// topic.
			_index.TextDragOver += delegate { _index.AllowTextDrop = true; _index.CurrentPage = "usage.htm"; };
			DragDropEffects effect = Drop(_index.IndexTree, new DataObject(DataFormats.Text, "how to"), Find(_index.IndexTree, "intro"), eDropPosition.Before, DragDropEffects.Copy);

			Assert.Equal(DragDropEffects.Copy, effect);
			Assert.Equal("setup,install,how to,intro", string.Join(",", _index.IndexTree.Nodes.Select(n => n.Text)));
			Assert.Equal("usage.htm", _index.IndexItems.Single(i => i.KeyWord == "how to").Topics[0].HtmlFile);
		}

		[Fact]
		public void IndexTreeUpdatesThePageKeywords()
		{
			File.WriteAllText(Path.Combine(_dir, "intro.htm"), "<html><head><title>Garden Tools</title></head></html>");
			// The page's keywords change from intro to install and start. Both now carry the page
			// as a topic, and intro, whose only topic was this page, is gone.
			_index.UpdateKeywords(new List<string> { "intro" }, new List<string> { "install", "start" }, "intro.htm");

			Assert.Equal(new[] { "install", "start" }, _index.GetPageIndexEntries("intro.htm"));
			// The topics take the page's title, read from the project folder.
			Assert.Equal(new[] { "Garden Tools", "Garden Tools" }, _index.IndexItems.SelectMany(i => i.Topics).Where(t => t.HtmlFile == "intro.htm").Select(t => t.Title));
			Assert.DoesNotContain("intro", _index.IndexItems.Select(i => i.KeyWord));
		}
	}
}
