/*
 * Tests the Utils helpers: file-name cleaning that confirms its proposal in a dialog, the
 * task-dialog message box, relative-path and href resolution, and HTML loading with encoding
 * detection. Tests that open a dialog arm a polling timer before the call. The call blocks until
 * the dialog closes, and the timer answers it by clicking a button. Tests that touch the disk
 * write a randomly named file in the temp folder and delete it in a finally block.
 */
using System.IO;
using System.Text;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using Xunit;

namespace lorbetec.Tests
{
    public class UtilsTests
    {
        /// <summary>
        /// Base of every path here; only the two loading tests create files, the rest just build
        /// path strings.
        /// </summary>
        private static readonly string Root = Path.GetTempPath();

        /// <summary>Presses the named button of the next dialog that opens.</summary>
        private static void PressInNextDialog(string buttonText)
        {
            // A Windows Forms timer ticks on the UI message loop, which the modal dialog keeps
            // pumping, so it fires while the tested call is blocked; it must be started before
            // that call.
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += delegate
            {
                if (Application.OpenForms.Count == 0) return;
                // The newest open form is taken as the dialog; ticks before it becomes visible are
                // ignored.
                Form dialog = Application.OpenForms[Application.OpenForms.Count - 1];
                if (!dialog.Visible) return;
                // Stopped before the search, so a button is pressed at most once per armed timer.
                timer.Stop();
                foreach (Control c in AllControls(dialog))
                {
                    if (c is Button && c.Text == buttonText) { ((Button)c).PerformClick(); return; }
                }
            };
            timer.Start();
        }

        /// <summary>
        /// Depth-first: each control is yielded before its children, so buttons nested inside
        /// panels are found too.
        /// </summary>
        private static System.Collections.Generic.IEnumerable<Control> AllControls(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control d in AllControls(c)) yield return d;
            }
        }

        [Fact]
        public void ValidFileNameKeepsAUsableName()
        {
            string name = Path.Combine(Root, "topic_1.htm");
            // No timer is armed here, so these calls are expected to open no dialog: a plain name
            // and the empty string come back unchanged.
            Assert.Equal(name, Utils.ValidFileName(name));
            Assert.Equal(string.Empty, Utils.ValidFileName(string.Empty));
        }

        [Fact]
        public void ValidFileNameProposesACleanNameAndTakesTheAnswer()
        {
            PressInNextDialog("OK");
            // The proposal drops the accent and turns the space into an underscore: "Café
            // menu.htm" becomes "Cafe_menu.htm", and OK accepts it.
            Assert.Equal(Path.Combine(Root, "Cafe_menu.htm"), Utils.ValidFileName(Path.Combine(Root, "Café menu.htm")));
        }

        [Fact]
        public void ValidFileNameIsEmptyWhenTheProposalIsCancelled()
        {
            PressInNextDialog("Cancel");
            Assert.Equal(string.Empty, Utils.ValidFileName(Path.Combine(Root, "a b.htm")));
        }

        [Fact]
        public void ShowMessageReturnsThePressedButton()
        {
            PressInNextDialog("No");
            Assert.Equal(eTaskDialogResult.No, Utils.ShowMessage("Delete?<br/>Really", eTaskDialogIcon.Question, "", "Delete", eTaskDialogButton.YesNo));
        }

        [Fact]
        public void GetRelativePathIsRelativeToTheFolder()
        {
            string baseDir = Path.Combine(Root, "help");
            string page = Path.Combine(baseDir, "a b", "t.htm");
            Assert.Equal(Path.Combine("a b", "t.htm"), Utils.GetRelativePath(page, baseDir));
            // With base "help", a file one level up gives "..\x.htm", and an already relative
            // input is returned as is.
            Assert.Equal(Path.Combine("..", "x.htm"), Utils.GetRelativePath(Path.Combine(Root, "x.htm"), baseDir));
            Assert.Equal("rel.htm", Utils.GetRelativePath("rel.htm", baseDir));
        }

        [Fact]
        public void FullFilenameFromHrefResolvesFilesOnly()
        {
            string baseDir = Path.Combine(Root, "help");
            string bookmark = null;
            // The text after '#' goes into bookmark, and the forward slash becomes the platform
            // separator before joining with the base folder.
            Assert.Equal(Path.Combine(baseDir, "sub", "p.htm"), Utils.FullFilenameFromHref("sub/p.htm#top", baseDir, ref bookmark));
            Assert.Equal("top", bookmark);
            Assert.Equal(Path.Combine(Root, "p.htm"), Utils.FullFilenameFromHref("../p.htm", baseDir));
            // Hrefs with a scheme, or made of only a fragment, name no local file and give an
            // empty string.
            Assert.Equal(string.Empty, Utils.FullFilenameFromHref("http://example.com/p.htm", baseDir));
            Assert.Equal(string.Empty, Utils.FullFilenameFromHref("#only", baseDir));
        }

        [Fact]
        public void LoadHtmlFileDetectsTheEncoding()
        {
            string file = Path.Combine(Root, Path.GetRandomFileName() + ".htm");
            try
            {
                // Encoding.Unicode writes UTF-16 with a byte-order mark, which the loader is
                // expected to report back.
                File.WriteAllText(file, "<html><body><p>Café</p></body></html>", Encoding.Unicode);
                Encoding encoding = null;
                HtmlAgilityPack.HtmlDocument doc = Utils.LoadHtmlFile(file, ref encoding);
                Assert.Equal(Encoding.Unicode, encoding);
                Assert.Equal("Café", doc.DocumentNode.SelectSingleNode("//p").InnerText);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void LoadHtmlFileRereadsAMisdetectedUnicodeFileAsUtf8()
        {
            string file = Path.Combine(Root, Path.GetRandomFileName() + ".htm");
            try
            {
                // UTF-8 text whose meta element claims UTF-16: read as UTF-16 there is no "html".
                File.WriteAllText(file, "<html><head><meta http-equiv=\"Content-Type\" content=\"text/html; charset=unicode\"></head><p>Café</p></html>", new UTF8Encoding(false));

                Encoding encoding = null;
                HtmlAgilityPack.HtmlDocument doc = Utils.LoadHtmlFile(file, ref encoding);
                Assert.Equal(Encoding.UTF8, encoding);
                Assert.Contains("Café", doc.DocumentNode.SelectSingleNode("//p").InnerText);
                // The one-argument overload returns null for a file that does not exist.
                Assert.Null(Utils.LoadHtmlFile(file + ".missing"));
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
