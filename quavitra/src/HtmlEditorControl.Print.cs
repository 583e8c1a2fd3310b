/*
 * Prints the page as plain text, one line per block, and runs an interactive spelling check. At
 * BeginPrint the page's text is stored in _printText; each PrintPage call draws the part that fits
 * inside the margins and moves _printPos on, until no text remains. RenderPages runs the same
 * PrintPage onto bitmaps for the control's own preview. SpellCheck uses the Hunspell list that
 * Dictionary loads once: NextMisspelling finds words in global offsets, SpellDialog asks what to
 * do, and ReplaceWord edits the text node.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using HtmlAgilityPack;
using WeCantSpell.Hunspell;

namespace quavitra
{
  /// <summary>Printing of the page's text, and the spelling check.</summary>
  public partial class HtmlEditorControl
  {
    #region Print

    /// <summary>
    /// Kept between PageSetup and printing; each print document gets a clone.
    /// </summary>
    private PageSettings _pageSettings;
    /// <summary>
    /// The text being printed, and the offset of its first character not yet printed; both carry
    /// over from one PrintPage call to the next.
    /// </summary>
    private string _printText;
    private int _printPos;

    private PrintDocument MakePrintDocument()
    {
      PrintDocument d = new PrintDocument();
      d.DocumentName = string.IsNullOrEmpty(FileName) ? "New Page" : Path.GetFileName(FileName);
      if (_pageSettings != null) d.DefaultPageSettings = (PageSettings)_pageSettings.Clone();
      // Taking the text at BeginPrint means each print run or preview starts from the first
      // character.
      d.BeginPrint += delegate { _printText = PageText(); _printPos = 0; };
      d.PrintPage += PrintPage;
      return d;
    }

    /// <summary>The page's text, a line for each block.</summary>
    internal string PageText()
    {
      return TextBetween(FirstPos(), LastPos());
    }

    private void PrintPage(object sender, PrintPageEventArgs e)
    {
      Font font = _compose.DefaultFont ?? Font;
      string rest = _printText.Substring(_printPos);
      int chars, lines;
      RectangleF area = e.MarginBounds;
      PrintDocument document = sender as PrintDocument;
      if (document != null && !document.PrintController.IsPreview)
      {
        // Mono's printer (not its preview) draws text in points: the page is drawn in points, its margins converted from hundredths of an inch
        e.Graphics.PageUnit = GraphicsUnit.Point;
        // Margin bounds come in hundredths of an inch; × 0.72 gives points (100 becomes 72).
        area = new RectangleF(area.X * 0.72F, area.Y * 0.72F, area.Width * 0.72F, area.Height * 0.72F);
      }
      StringFormat format = new StringFormat(StringFormatFlags.LineLimit);
      // With LineLimit only whole lines are drawn; chars tells how much of the text fits.
      e.Graphics.MeasureString(rest, font, area.Size, format, out chars, out lines);
      // When not even one line fits, one character is forced onto the page so printing still moves
      // forward.
      if (chars == 0 && rest.Length > 0) chars = 1;
      e.Graphics.DrawString(rest.Substring(0, chars), font, Brushes.Black, area, format);
      _printPos += chars;
      e.HasMorePages = _printPos < _printText.Length;
    }

    public void Print(bool preview)
    {
      // The print dialog is shown only for real printing, never for a preview.
      Print(preview, string.Empty, !preview);
    }

    /// <summary>Prints the page's text: on the named printer (or the default), after the print dialog when asked, or into a preview.</summary>
    public void Print(bool preview, string printer, bool showDialog)
    {
      IWin32Window owner = ContainerControl ?? FindForm();
      try
      {
        using (PrintDocument d = MakePrintDocument())
        {
          if (!string.IsNullOrEmpty(printer)) d.PrinterSettings.PrinterName = printer;
          if (preview && PrinterSettings.InstalledPrinters.Count == 0)
          {
            // Mono's preview needs an installed printer: the pages are drawn on bitmaps instead
            ShowOwnPreview(owner);
            return;
          }
          if (preview)
          {
            using (PrintPreviewDialog p = new PrintPreviewDialog { Document = d, Width = 800, Height = 600 })
              p.ShowDialog(owner);
            return;
          }
          if (showDialog)
          {
            using (PrintDialog p = new PrintDialog { Document = d, UseEXDialog = true })
              if (p.ShowDialog(owner) != DialogResult.OK) return;
          }
          d.Print();
        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(owner, ex.Message, "Print", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }

    /// <summary>The pages as bitmaps of a Letter sheet at 100 dpi with inch margins.</summary>
    internal List<Bitmap> RenderPages()
    {
      List<Bitmap> pages = new List<Bitmap>();
      _printText = PageText();
      _printPos = 0;
      do
      {
        Bitmap b = new Bitmap(850, 1100);
        using (Graphics g = Graphics.FromImage(b))
        {
          g.Clear(Color.White);
          // The margin rectangle leaves 100 px on each side, which is one inch at 100 px per inch
          // on an 850 × 1100 sheet. The sender is not a PrintDocument, so PrintPage keeps the
          // pixel units.
          PrintPageEventArgs e = new PrintPageEventArgs(g, new Rectangle(100, 100, 650, 900), new Rectangle(0, 0, 850, 1100), null);
          PrintPage(this, e);
          pages.Add(b);
          if (!e.HasMorePages) break;
        }
      } while (pages.Count < 500);
      return pages;
    }

    private void ShowOwnPreview(IWin32Window owner)
    {
      List<Bitmap> pages = RenderPages();
      using (Form f = new Form { Text = "Print Preview", Width = 760, Height = 700, StartPosition = FormStartPosition.CenterParent })
      {
        FlowLayoutPanel panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = Color.Gray, FlowDirection = FlowDirection.TopDown, WrapContents = false };
        foreach (Bitmap b in pages)
          panel.Controls.Add(new PictureBox { Image = b, Size = new Size(595, 770), SizeMode = PictureBoxSizeMode.Zoom, Margin = new Padding(60, 10, 10, 10), BorderStyle = BorderStyle.FixedSingle });
        Button close = new Button { Text = "Close", Dock = DockStyle.Top, DialogResult = DialogResult.Cancel };
        f.Controls.Add(panel);
        f.Controls.Add(close);
        f.CancelButton = close;
        f.ShowDialog(owner);
      }
      // The bitmaps are disposed only after the preview window has closed.
      foreach (Bitmap b in pages) b.Dispose();
    }

    public void PageSetup()
    {
      IWin32Window owner = ContainerControl ?? FindForm();
      try
      {
        // Created on first use; the dialog edits these settings in place.
        if (_pageSettings == null) _pageSettings = new PageSettings();
        using (PageSetupDialog d = new PageSetupDialog { PageSettings = _pageSettings })
          d.ShowDialog(owner);
      }
      catch (Exception ex)
      {
        MessageBox.Show(owner, ex.Message, "Page Setup", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }

    #endregion

    #region Spelling

    private static WordList _dictionary;
    /// <summary>
    /// Letters, with apostrophes only inside a word: "don't" is one word, while digits and hyphens
    /// split words.
    /// </summary>
    private static readonly Regex WordPattern = new Regex(@"[\p{L}]+(?:'[\p{L}]+)*");

    /// <summary>The en_US Hunspell dictionary: beside the program, or Debian's hunspell-en-us.</summary>
    internal static WordList Dictionary()
    {
      if (_dictionary != null) return _dictionary;
      string[] dirs = { AppDomain.CurrentDomain.BaseDirectory, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dictionaries"), "/usr/share/hunspell", "/usr/share/myspell/dicts" };
      foreach (string d in dirs)
      {
        string dic = Path.Combine(d, "en_US.dic"), aff = Path.Combine(d, "en_US.aff");
        // The first folder holding both files wins, and the list is kept statically; a failed
        // search is not cached, so it runs again next time.
        if (File.Exists(dic) && File.Exists(aff)) return _dictionary = WordList.CreateFromFiles(dic, aff);
      }
      return null;
    }

    /// <summary>The first word at or after global place from that check rejects; false when there is none.</summary>
    internal bool NextMisspelling(int from, Func<string, bool> check, out int start, out string word)
    {
      List<HtmlNode> l = Texts;
      for (int i = 0; i < l.Count; i++)
      {
        string t = TextOf(l[i]);
        // _textStart[i] is the global offset of text node i; nodes that end before from are
        // skipped.
        if (_textStart[i] + t.Length < from) continue;
        foreach (Match m in WordPattern.Matches(t))
        {
          int g = _textStart[i] + m.Index;
          // A word that starts before from is skipped even if it runs past from.
          if (g < from) continue;
          if (!check(m.Value)) { start = g; word = m.Value; return true; }
        }
      }
      start = -1; word = null;
      return false;
    }

    /// <summary>Replaces the word at global place start (within one text node).</summary>
    internal void ReplaceWord(int start, string word, string with)
    {
      TextPos p = FromGlobal(start, true);
      BeginChange();
      string t = TextOf(p.Node);
      // The word is expected to lie inside this node's text, starting at p.Offset.
      SetText(p.Node, t.Substring(0, p.Offset) + with + t.Substring(p.Offset + word.Length));
      DomChanged();
      // The selection then covers the replacement, with the caret after it.
      _anchor = new TextPos(p.Node, p.Offset);
      _caret = new TextPos(p.Node, p.Offset + with.Length);
      EndChange();
    }

    /// <summary>Checks the page's words; each misspelt one is shown selected and can be replaced or skipped.</summary>
    public void SpellCheck(bool silent)
    {
      IWin32Window owner = ContainerControl ?? FindForm();
      WordList dict = Dictionary();
      if (dict == null)
      {
        MessageBox.Show(owner, "No spelling dictionary (en_US.dic, en_US.aff) was found.", "Spelling", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        return;
      }
      // Ignored words match regardless of case, while change-all words must match exactly.
      HashSet<string> ignored = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
      Dictionary<string, string> changeAll = new Dictionary<string, string>();
      int from = 0, start;
      string word;
      while (NextMisspelling(from, w => ignored.Contains(w) || dict.Check(w), out start, out word))
      {
        string to;
        // A word chosen for Change All is replaced without asking. from moves past the new text so
        // it isn't checked again: a change at 10 to "their" continues from 15.
        if (changeAll.TryGetValue(word, out to)) { ReplaceWord(start, word, to); from = start + to.Length; continue; }
        // The word is selected, scrolled into view and painted before the dialog opens.
        SelectGlobal(start, start + word.Length);
        ScrollToCaret();
        Refresh();
        List<string> suggestions = dict.Suggest(word).Take(10).ToList();
        SpellDialog.Answer a = SpellDialog.Ask(owner, word, suggestions, out to);
        switch (a)
        {
          case SpellDialog.Answer.Change: ReplaceWord(start, word, to); from = start + to.Length; break;
          case SpellDialog.Answer.ChangeAll: changeAll[word] = to; ReplaceWord(start, word, to); from = start + to.Length; break;
          case SpellDialog.Answer.IgnoreAll: ignored.Add(word); from = start + word.Length; break;
          case SpellDialog.Answer.Ignore: from = start + word.Length; break;
          // Cancel or closing the dialog ends the check without the completion message.
          default: return;
        }
      }
      if (!silent) MessageBox.Show(owner, "The spelling check is complete.", "Spelling", MessageBoxButtons.OK, MessageBoxIcon.Information);
    }

    #endregion
  }

  /// <summary>Shows a misspelt word with suggestions: change (all) or ignore (all).</summary>
  internal class SpellDialog : Form
  {
    public enum Answer { Cancel, Ignore, IgnoreAll, Change, ChangeAll }
    private Answer _answer = Answer.Cancel;
    private TextBox _to = new TextBox();
    private ListBox _list = new ListBox();

    private SpellDialog(string word, List<string> suggestions)
    {
      Text = "Spelling";
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MinimizeBox = MaximizeBox = false;
      StartPosition = FormStartPosition.CenterParent;
      ClientSize = new Size(380, 230);
      Controls.Add(new Label { Text = "Not in dictionary: " + word, Location = new Point(10, 10), AutoSize = true });
      Controls.Add(new Label { Text = "Change to:", Location = new Point(10, 38), AutoSize = true });
      _to.SetBounds(90, 34, 180, 22);
      // The box starts with the first suggestion, or with the word itself when there is none;
      // choosing a suggestion copies it into the box.
      _to.Text = suggestions.Count > 0 ? suggestions[0] : word;
      _list.SetBounds(10, 64, 260, 150);
      foreach (string s in suggestions) _list.Items.Add(s);
      _list.SelectedIndexChanged += delegate { if (_list.SelectedItem != null) _to.Text = (string)_list.SelectedItem; };
      Controls.Add(_to); Controls.Add(_list);
      AddButton("Ignore", Answer.Ignore, 34);
      AddButton("Ignore All", Answer.IgnoreAll, 64);
      // Enter answers Change.
      AcceptButton = AddButton("Change", Answer.Change, 94);
      AddButton("Change All", Answer.ChangeAll, 124);
      Button cancel = AddButton("Cancel", Answer.Cancel, 184);
      CancelButton = cancel;
    }

    private Button AddButton(string text, Answer a, int y)
    {
      Button b = new Button { Text = text, Location = new Point(285, y), Width = 85 };
      // Each button records its answer and closes the dialog; closing it any other way leaves
      // Cancel.
      b.Click += delegate { _answer = a; DialogResult = DialogResult.OK; };
      Controls.Add(b);
      return b;
    }

    public static Answer Ask(IWin32Window owner, string word, List<string> suggestions, out string to)
    {
      using (SpellDialog d = new SpellDialog(word, suggestions))
      {
        d.ShowDialog(owner);
        // The box's text is returned whatever the answer, Ignore included.
        to = d._to.Text;
        return d._answer;
      }
    }
  }
}
