/*
 * Drives the Editor form from code as a user would. Open builds and shows the form, then pumps
 * messages until the design control reports the file loaded. Tests then call the form's non-public
 * menu handlers and read its controls through reflection, looking them up by field and method
 * name. Keys are sent by invoking the protected OnKeyDown and OnKeyPress, and dialogs opened by a
 * handler are answered by timers started before the handler runs. Most tests save through the menu
 * and check the file, and Close clears the unsaved-change markers before disposing the form.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using HtmlEditor;
using quavitra;
using ScintillaNet;
using Xunit;

namespace HtmlEditor.Tests
{
    /// <summary>
    /// The Editor as Program.Main makes it (Editor(file), shown), driven through its menu handlers.
    /// </summary>
    public class EditorTests
    {
        /// <summary>
        /// Covers non-public as well as public instance members, because the handlers and control
        /// fields looked up by name are non-public.
        /// </summary>
        private const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;

        /// <summary>
        /// Each page gets its own random temp folder, so base tags and relative paths point at a
        /// folder no other test uses.
        /// </summary>
        private static string NewPage(string body)
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "page.htm");
            File.WriteAllText(file, "<html><head><title>Test page</title></head><body>" + body + "</body></html>");
            return file;
        }

        /// <summary>
        /// Processes pending messages in 10 ms steps until done returns true or ten seconds pass.
        /// The final check calls done once more, so a condition met right at the deadline still
        /// passes.
        /// </summary>
        private static void Pump(Func<bool> done)
        {
            DateTime until = DateTime.Now.AddSeconds(10);
            while (!done() && DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
            Assert.True(done(), "timed out");
        }

        private static Editor Open(string file)
        {
            Editor editor = new Editor(file);
            editor.Show();
            // Loading is asynchronous, so both the file name and a ReadyState of "complete" must
            // hold before keys or commands are sent. The extra DoEvents lets handlers queued by
            // the load run first.
            Pump(() => Design(editor).FileName == file && Design(editor).ReadyState == "complete");
            Application.DoEvents();
            return editor;
        }

        /// <summary>
        /// A renamed field makes GetField return null, and the GetValue call then throws instead of
        /// returning a control.
        /// </summary>
        private static T Get<T>(Editor editor, string field) { return (T)typeof(Editor).GetField(field, Any).GetValue(editor); }
        private static HtmlEditorControl Design(Editor editor) { return Get<HtmlEditorControl>(editor, "htmlEditorControl"); }
        private static Scintilla Code(Editor editor) { return Get<Scintilla>(editor, "HtmlCodeViewer"); }

        private static void Click(Editor editor, string handler)
        {
            // Handlers get a null sender and empty event args, so they are expected to work
            // without knowing which menu item raised them.
            typeof(Editor).GetMethod(handler, Any).Invoke(editor, new object[] { null, EventArgs.Empty });
            Application.DoEvents();
        }

        // A user's keys on the design surface.
        private static void Key(Control c, Keys keys) { typeof(Control).GetMethod("OnKeyDown", Any).Invoke(c, new object[] { new KeyEventArgs(keys) }); }
        private static void Type(Control c, string text)
        {
            // Each character becomes one OnKeyPress call, with no key-down or key-up around it.
            foreach (char ch in text) typeof(Control).GetMethod("OnKeyPress", Any).Invoke(c, new object[] { new KeyPressEventArgs(ch) });
        }

        private static string Save(Editor editor)
        {
            Click(editor, "MenuItemFileSave_Click");
            return File.ReadAllText(Design(editor).FileName);
        }

        private static void Close(Editor editor)
        {
            // Both markers of unsaved changes are reset before disposing: the design control's
            // Dirty flag, and the code viewer's Tag, which reads "Dirty" after code edits.
            Design(editor).Dirty = false;
            Code(editor).Tag = "";
            editor.Dispose();
        }

        // Answers the next modal dialog of type T (a timer runs inside its message loop).
        private static void Answer<T>(Action<T> fill) where T : Form
        {
            // The timer stops at the first visible dialog of type T, so it answers only once.
            // Setting DialogResult to OK then closes the dialog as if confirmed, after fill has
            // changed its values.
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    T dialog = f as T;
                    if (dialog == null || !dialog.Visible) continue;
                    timer.Stop();
                    fill(dialog);
                    dialog.DialogResult = DialogResult.OK;
                    return;
                }
            };
            timer.Start();
        }

        // Types a path into the next file dialog and presses its Open/Save button (Mono's file dialogs run a form of their own).
        private static void AnswerFile(string path)
        {
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    // The FileDialog is reached through the form's non-public owner field. Forms
                    // without that field give null through ?. and are skipped, as are hidden ones.
                    FileDialog dialog = f.GetType().GetField("owner", Any)?.GetValue(f) as FileDialog;
                    if (dialog == null || !f.Visible) continue;
                    timer.Stop();
                    ((ComboBox)typeof(FileDialog).GetField("fileNameComboBox", Any).GetValue(dialog)).Text = path;
                    ((Button)typeof(FileDialog).GetField("openSaveButton", Any).GetValue(dialog)).PerformClick();
                    return;
                }
            };
            timer.Start();
        }

        [Fact]
        public void OpenTypeSaveAndReadBack()
        {
            string file = NewPage("<p>Hello world</p>");
            Editor editor = Open(file);
            // The title is a fixed prefix followed by the full path of the opened file.
            Assert.Equal("HTML Editor - " + file, editor.Text);
            HtmlEditorControl design = Design(editor);
            // Ctrl+End puts the caret at the end of the document, so the typed text lands right
            // after "Hello world".
            Key(design, Keys.Control | Keys.End);
            Type(design, " again");
            Assert.True(design.Dirty);
            string saved = Save(editor);
            Assert.Contains("Hello world again", saved);
            // The temporary base tag the editor adds while editing must not reach the saved file.
            Assert.DoesNotContain("<base", saved);
            Assert.False(design.Dirty);
            Close(editor);
        }

        [Fact]
        public void CodeViewShowsTheTidiedSourceAndSavesItsEdits()
        {
            // The unclosed upper-case <P> tags show whether the code view tidies the source. The
            // check lower-cases the text, removes line breaks and then expects a closing </p>
            // after two.
            string file = NewPage("<P>one<P>two");
            Editor editor = Open(file);
            Click(editor, "MenuItemViewCode_Click");
            Scintilla code = Code(editor);
            Assert.True(code.Visible);
            Assert.Contains("<title>Test page</title>", code.Text);
            Assert.Contains("two</p>", code.Text.ToLowerInvariant().Replace("\r", "").Replace("\n", ""));
            Assert.DoesNotContain("<base", code.Text);
            // An empty Tag right after switching to code view means there are no code edits yet.
            Assert.Equal("", (string)code.Tag);

            code.Text = code.Text.Replace("two", "three");
            // Here the menu item itself is clicked, running whatever is wired to it. Afterwards
            // Tag reads "Dirty", and saving writes the edited code.
            Get<ToolStripMenuItem>(editor, "MenuItemViewCode").PerformClick();
            Assert.Equal("Dirty", (string)code.Tag);
            Assert.Contains("three", Save(editor));
            Close(editor);
        }

        [Fact]
        public void ViewFoldWrapNavigateAndPreview()
        {
            Editor editor = Open(NewPage("<table>\n<tr>\n<td>a</td>\n</tr>\n</table>"));
            Click(editor, "MenuItemViewCode_Click");
            Scintilla code = Code(editor);
            string source = code.Text;
            Click(editor, "MenuItemViewFoldAll_Click");
            // Folding changes only what is shown: the text still equals the source, while Lines
            // (read through TextBoxBase) has fewer entries and the viewer is read-only.
            Assert.Equal(source, code.Text);
            int lines = source.Split('\n').Length;
            Assert.True(((TextBoxBase)code).Lines.Length < lines);
            Assert.True(code.ReadOnly);
            Click(editor, "MenuItemViewUnfoldAll_Click");
            Assert.Equal(lines, ((TextBoxBase)code).Lines.Length);

            Click(editor, "MenuItemViewWordWrap_Click");
            Assert.Equal(WrapMode.Word, code.LineWrap.Mode);

            // The caret is placed on <td> and a Down key-up is raised. Navigating backward then
            // returns to position 0 and forward comes back to <td>, so that key-up recorded the
            // position.
            code.SelectionStart = source.IndexOf("<td>");
            code.SelectionLength = 0;
            typeof(Scintilla).GetMethod("OnKeyUp", Any).Invoke(code, new object[] { new KeyEventArgs(Keys.Down) });
            Click(editor, "MenuItemViewNavigateBackward_Click");
            Assert.Equal(0, code.SelectionStart);
            Click(editor, "MenuItemViewNavigateForvard_Click");
            Assert.Equal(source.IndexOf("<td>"), code.SelectionStart);

            // After a code edit, switching to design and then to preview leaves design mode, and
            // the document still holds the changed cell b.
            code.Text = source.Replace(">a<", ">b<");
            Click(editor, "MenuItemViewDesign_Click");
            Click(editor, "MenuItemViewPreview_Click");
            Assert.False(Design(editor).IsDesignMode);
            Assert.Contains(">b<", Design(editor).GetDocumentSource());
            Close(editor);
        }

        [Fact]
        public void UndoRestoresInDesignAndInCode()
        {
            Editor editor = Open(NewPage("<p>Hello</p>"));
            HtmlEditorControl design = Design(editor);
            // Undo is checked in both views. In design, one typed character is undone back to the
            // exact earlier source; in code, a cut is undone and then redone.
            string before = design.GetDocumentSource();
            Key(design, Keys.Control | Keys.End);
            Type(design, "X");
            Click(editor, "MenuItemEditUndo_Click");
            Assert.Equal(before, design.GetDocumentSource());

            Click(editor, "MenuItemViewCode_Click");
            Scintilla code = Code(editor);
            string source = code.Text;
            code.SelectionStart = source.IndexOf("Hello");
            code.SelectionLength = 5;
            Click(editor, "MenuItemEditCut_Click");
            Assert.DoesNotContain("Hello", code.Text);
            Click(editor, "MenuItemEditUndo_Click");
            Assert.Equal(source, code.Text);
            Click(editor, "MenuItemEditRedo_Click");
            Assert.DoesNotContain("Hello", code.Text);
            Close(editor);
        }

        [Fact]
        public void CodeViewClipboardCommandsReachTheViewer()
        {
            Editor editor = Open(NewPage("<p>Hello</p>"));
            Click(editor, "MenuItemViewCode_Click");
            Scintilla code = Code(editor);
            code.SelectionStart = code.Text.IndexOf("Hello");
            code.SelectionLength = 5;
            Click(editor, "MenuItemEditCopy_Click");
            Assert.Equal("Hello", Clipboard.GetText());
            // With the selection collapsed at the start of Hello, pasting inserts before it,
            // giving HelloHello.
            code.SelectionLength = 0;
            Click(editor, "MenuItemEditPaste_Click");
            Assert.Contains("HelloHello", code.Text);
            Close(editor);
        }

        [Fact]
        public void BaseTagIsAddedForTheFolderAndOnlyTheTempOneRemoved()
        {
            // The base href is the folder plus a trailing backslash (\\ inside the escaped
            // literal). The tag is placed before the first <link> and marked temp="1", so it can
            // be told apart from a page's own base tag.
            string html = Editor.SetBaseTag("<html><head><link href=\"a.css\"></head><body></body></html>", "/site");
            Assert.Contains("<base href=\"/site\\\" temp=\"1\"><link", html);
            Editor.RemoveTempBaseTag(ref html);
            Assert.DoesNotContain("<base", html);

            string own = "<html><head><base href=\"x/\"></head></html>";
            string kept = own;
            Editor.RemoveTempBaseTag(ref kept);
            // Assert.Same shows that a page whose base tag has no temp mark comes back as the very
            // same string instance.
            Assert.Same(own, kept);
            // Without a <head>, one is created and the base tag goes into it, even when a <link>
            // precedes the content.
            Assert.Contains("<head><base", Editor.SetBaseTag("<p>x</p>", "/d"));
            Assert.Contains("<head><base", Editor.SetBaseTag("<link href=\"a.css\"><p>x</p>", "/d"));
        }

        [Fact]
        public void CommandLineFileIsLoadedOnceOnReadyState()
        {
            string file = NewPage("<p>Hello</p>");
            Editor editor = Open(file);
            HtmlEditorControl design = Design(editor);
            Key(design, Keys.Control | Keys.End);
            Type(design, "X");
            // A later load raises ReadyStateChanged again; the file must not be read again.
            design.LoadDocument(design.GetDocumentSource());
            Pump(() => design.ReadyState == "complete");
            Application.DoEvents();
            Assert.Contains("HelloX", design.GetDocumentSource());
            Close(editor);
        }

        [Fact]
        public void InsertCommandsGoIntoTheSavedPage()
        {
            Editor editor = Open(NewPage("<p>Hello</p>"));
            HtmlEditorControl design = Design(editor);
            Key(design, Keys.Control | Keys.End);
            Click(editor, "MenuItemInsertBreak_Click");
            // Lower-casing keeps the check independent of the case of the tags the control writes.
            string saved = Save(editor).ToLowerInvariant();
            Assert.Contains("<br", saved);
            Close(editor);
        }

        [Fact]
        public void FormatCommandsGoIntoTheSavedPage()
        {
            Editor editor = Open(NewPage("<p>Hello</p>"));
            Click(editor, "MenuItemEditSelectAll_Click");
            Click(editor, "MenuItemFontBold_Click");
            string saved = Save(editor).ToLowerInvariant();
            // Either <b> or <strong> counts as bold here.
            Assert.Matches("<(b|strong)>", saved);
            Close(editor);
        }

        [Fact]
        public void TableCommandsGoIntoTheSavedPage()
        {
            Editor editor = Open(NewPage("<p>Hello</p>"));
            Key(Design(editor), Keys.Control | Keys.End);
            // The answer must be armed before the menu click, because the click blocks in
            // ShowDialog until the timer closes the dialog.
            Answer<TablePropertyForm>(dialog =>
            {
                HtmlTableProperty p = dialog.TableProperties;
                p.TableRows = 2;
                p.TableColumns = 3;
                p.CaptionText = "Prices";
                dialog.TableProperties = p;
            });
            Click(editor, "MenuItemTableInsertTable_Click");
            string saved = Save(editor).ToLowerInvariant();
            Assert.Contains("<caption>prices</caption>", saved);
            // Splitting on "<tr" and "<td" counts the rows and cells: 2 rows of 3 columns give 6
            // cells, and the original page has none of either.
            Assert.Equal(2, saved.Split(new[] { "<tr" }, StringSplitOptions.None).Length - 1);
            Assert.Equal(6, saved.Split(new[] { "<td" }, StringSplitOptions.None).Length - 1);
            Close(editor);
        }

        [Fact]
        public void OpenAfterSaveAsShowsTheOpenedFile()
        {
            string a = NewPage("<p>Page A</p>");
            string other = NewPage("<p>Other</p>");
            Editor editor = Open(other);
            // Each AnswerFile is armed just before the command that opens a file dialog: first
            // Save As to b.htm in the other page's folder, then Open of page A.
            AnswerFile(Path.Combine(Path.GetDirectoryName(other), "b.htm"));
            Click(editor, "MenuItemFileSaveAs_Click");
            AnswerFile(a);
            Click(editor, "MenuItemFileOpen_Click");
            Application.DoEvents();
            Assert.Contains("Page A", Design(editor).GetDocumentSource());
            // The title must follow the opened file, not the name chosen in Save As.
            Assert.Equal("HTML Editor - " + a, editor.Text);
            Close(editor);
        }

        [Fact]
        public void DoctypeStaysInCodeViewAndSavedFileButNotInANewPage()
        {
            const string doctype = "<!DOCTYPE HTML PUBLIC \"-//W3C//DTD HTML 4.01 Transitional//EN\" \"http://www.w3.org/TR/html4/loose.dtd\">";
            string file = NewPage("<p>Hello</p>");
            File.WriteAllText(file, doctype + "\n" + File.ReadAllText(file));
            Editor editor = Open(file);
            Click(editor, "MenuItemViewCode_Click");
            Assert.StartsWith(doctype, Code(editor).Text);
            Click(editor, "MenuItemViewDesign_Click");
            Assert.StartsWith(doctype, Save(editor));

            // A new page has no file yet, so saving shows a file dialog, answered with new.htm.
            // The doctype of the earlier page must not be carried into it.
            Click(editor, "MenuItemFileNew_Click");
            Type(Design(editor), "New page");
            string fresh = Path.Combine(Path.GetDirectoryName(file), "new.htm");
            AnswerFile(fresh);
            Assert.DoesNotContain("loose.dtd", Save(editor));
            Assert.Equal(fresh, Design(editor).FileName);
            Close(editor);
        }

        [Fact]
        public void SelectAllChangesNoBlockAndAStyleFormatsEveryOne()
        {
            Editor editor = Open(NewPage("<h1>a</h1><h2>b</h2><p>c</p><ul><li>d</li></ul><table><tr><td>e</td></tr></table>"));
            HtmlEditorControl design = Design(editor);
            string before = design.GetDocumentSource();
            Click(editor, "MenuItemEditSelectAll_Click");
            // Select All alone must neither change the source nor mark the page dirty.
            Assert.Equal(before, design.GetDocumentSource());
            Assert.False(design.Dirty);
            Click(editor, "MenuItemFormatStyle3_Click");
            // Applying the third style to the whole selection must produce five <h2> tags, one for
            // each of the five blocks in the page (h1, h2, p, li, td).
            Assert.Equal(5, design.GetDocumentSource().Split(new[] { "<h2>" }, StringSplitOptions.None).Length - 1);
            Close(editor);
        }
    }
}
