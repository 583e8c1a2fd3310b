// Stand-in for ScintillaNet's find/replace dialogs and printing (see Scintilla.cs): a small
// non-modal find/replace window over the control's text, and printing/preview/page setup of the
// text through a PrintDocument.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace ScintillaNet
{
    public class FindReplace
    {
        private readonly Scintilla _owner;
        private FindReplaceForm _form;

        internal FindReplace(Scintilla owner) { _owner = owner; }

        internal Scintilla Viewer { get { return _owner; } }

        /// <summary>
        /// The window offers only Find Next, Replace, Replace All and Match case. ScintillaNet's
        /// own find/replace dialog also has options such as whole word, regular expressions and
        /// search direction.
        /// </summary>
        public void ShowFind() { Show(false); }
        public void ShowReplace() { Show(true); }

        private void Show(bool replace)
        {
            if (_form == null || _form.IsDisposed) _form = new FindReplaceForm(this);
            _form.SetReplaceMode(replace);
            if (_owner.SelectionLength > 0 && _owner.SelectedText.IndexOf('\n') < 0)
                _form.FindText = _owner.SelectedText;
            if (!_form.Visible) _form.Show(_owner.FindForm());
            _form.Activate();
        }

        /// <summary>Selects the next match after the selection (wrapping round); false when there is none.</summary>
        internal bool FindNext(string what, bool matchCase)
        {
            if (string.IsNullOrEmpty(what)) return false;
            _owner.UnfoldAll();
            string text = _owner.Text;
            StringComparison cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            int from = Math.Min(_owner.SelectionStart + _owner.SelectionLength, text.Length);
            int at = text.IndexOf(what, from, cmp);
            if (at < 0) at = text.IndexOf(what, 0, cmp);
            if (at < 0) return false;
            _owner.SelectAndReport(at, what.Length, true);
            return true;
        }

        internal bool Replace(string what, string with, bool matchCase)
        {
            StringComparison cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            _owner.UnfoldAll();
            if (!string.IsNullOrEmpty(what) && string.Equals(_owner.SelectedText, what, cmp))
                _owner.SelectedText = with;
            return FindNext(what, matchCase);
        }

        internal int ReplaceAll(string what, string with, bool matchCase)
        {
            if (string.IsNullOrEmpty(what)) return 0;
            _owner.UnfoldAll();
            StringComparison cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            string text = _owner.Text;
            var sb = new System.Text.StringBuilder();
            int count = 0, pos = 0, at;
            while ((at = text.IndexOf(what, pos, cmp)) >= 0)
            {
                sb.Append(text, pos, at - pos).Append(with);
                pos = at + what.Length;
                count++;
            }
            if (count == 0) return 0;
            sb.Append(text, pos, text.Length - pos);
            _owner.ApplyEdit(sb.ToString(), _owner.SelectionStart, true);
            return count;
        }
    }

    internal class FindReplaceForm : Form
    {
        private readonly FindReplace _find;
        private readonly TextBox _what = new TextBox();
        private readonly TextBox _with = new TextBox();
        private readonly Label _withLabel = new Label();
        private readonly CheckBox _case = new CheckBox();
        private readonly Button _next = new Button();
        private readonly Button _replace = new Button();
        private readonly Button _replaceAll = new Button();
        private readonly Button _close = new Button();
        private readonly Label _status = new Label();

        public FindReplaceForm(FindReplace find)
        {
            _find = find;
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(400, 130);
            var l1 = new Label { Text = "Find what:", Location = new Point(8, 12), AutoSize = true };
            _what.SetBounds(95, 8, 190, 20);
            _withLabel.Text = "Replace with:";
            _withLabel.SetBounds(8, 40, 85, 20);
            _with.SetBounds(95, 36, 190, 20);
            _case.Text = "Match case";
            _case.SetBounds(8, 68, 150, 22);
            _status.SetBounds(8, 100, 280, 20);
            _next.Text = "Find Next";
            _next.SetBounds(300, 6, 92, 24);
            _replace.Text = "Replace";
            _replace.SetBounds(300, 34, 92, 24);
            _replaceAll.Text = "Replace All";
            _replaceAll.SetBounds(300, 62, 92, 24);
            _close.Text = "Close";
            _close.SetBounds(300, 96, 92, 24);
            _next.Click += delegate { Report(_find.FindNext(_what.Text, _case.Checked)); };
            _replace.Click += delegate { Report(_find.Replace(_what.Text, _with.Text, _case.Checked)); };
            _replaceAll.Click += delegate
            {
                _status.Text = _find.ReplaceAll(_what.Text, _with.Text, _case.Checked) + " replaced.";
            };
            _close.Click += delegate { HideAndReturn(); };
            AcceptButton = _next;
            CancelButton = _close;
            Controls.AddRange(new Control[] { l1, _what, _withLabel, _with, _case, _status, _next, _replace, _replaceAll, _close });
        }

        public string FindText { get { return _what.Text; } set { _what.Text = value; } }

        public void SetReplaceMode(bool replace)
        {
            Text = replace ? "Replace" : "Find";
            _withLabel.Visible = _with.Visible = _replace.Visible = _replaceAll.Visible = replace;
            _status.Text = string.Empty;
        }

        // Back to the text, where the user goes on.
        private void HideAndReturn()
        {
            Hide();
            if (Owner != null) Owner.Activate();
            _find.Viewer.Focus();
        }

        private void Report(bool found)
        {
            _status.Text = found ? string.Empty : "The text was not found.";
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Closing only hides, so the next Find keeps the last search.
            if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; HideAndReturn(); }
            base.OnFormClosing(e);
        }
    }

    public class Printing
    {
        private readonly Scintilla _owner;
        private readonly PrintDocument _document = new PrintDocument();
        private string[] _lines;
        private int _next, _column;

        internal Printing(Scintilla owner)
        {
            _owner = owner;
            _document.BeginPrint += delegate
            {
                _lines = _owner.Text.Replace("\r\n", "\n").Replace("\t", "    ").Split('\n');
                _next = _column = 0;
            };
            _document.PrintPage += PrintPage;
        }

        public void PrintPreview()
        {
            using (var dlg = new PrintPreviewDialog())
            {
                dlg.Document = _document;
                dlg.ShowDialog(_owner.FindForm());
            }
        }

        public void Print(bool showPrintDialog)
        {
            if (showPrintDialog)
            {
                using (var dlg = new PrintDialog())
                {
                    dlg.Document = _document;
                    dlg.UseEXDialog = true;
                    if (dlg.ShowDialog(_owner.FindForm()) != DialogResult.OK) return;
                }
            }
            _document.PrintController = new StandardPrintController();   // Mono's preview leaves its own on the document
            _document.Print();
        }

        public void ShowPageSetupDialog()
        {
            using (var dlg = new PageSetupDialog())
            {
                dlg.Document = _document;
                dlg.ShowDialog(_owner.FindForm());
            }
        }

        private void PrintPage(object sender, PrintPageEventArgs e)
        {
            // Mono's printer (not its preview) draws text in points whatever the page unit: there
            // the page is drawn in points, its margins converted from hundredths of an inch.
            RectangleF area = e.MarginBounds;
            if (!_document.PrintController.IsPreview)
            {
                e.Graphics.PageUnit = GraphicsUnit.Point;
                area = new RectangleF(area.X * 0.72F, area.Y * 0.72F, area.Width * 0.72F, area.Height * 0.72F);
            }
            float y = area.Top;
            // Prints plain black text in a 9-point font of the control's family, with no colours,
            // styles or line numbers. ScintillaNet prints the styled text through Scintilla's own
            // page formatting.
            using (var font = new Font(_owner.Font.FontFamily, 9F))
            {
                // Mono neither wraps nor measures a line to the width: a line is cut into pieces of
                // as many characters as fit at the width of an M, each printed on a line of its own.
                float height = e.Graphics.MeasureString("M", font).Height;
                float charWidth = e.Graphics.MeasureString(new string('M', 100), font, PointF.Empty, StringFormat.GenericTypographic).Width / 100;
                int perLine = Math.Max(1, (int)(area.Width / charWidth));
                while (_next < _lines.Length)
                {
                    string line = _lines[_next];
                    if (y + height > area.Bottom && y > area.Top) break;
                    string piece = line.Substring(_column, Math.Min(perLine, line.Length - _column));
                    e.Graphics.DrawString(piece, font, Brushes.Black, area.Left, y, StringFormat.GenericTypographic);
                    y += height;
                    _column += piece.Length;
                    if (_column >= line.Length) { _next++; _column = 0; }
                }
            }
            e.HasMorePages = _next < _lines.Length;
        }
    }
}
