/*
 * Builds the editor's small WinForms dialogs in code, with every control placed at fixed pixel
 * positions. Each modal dialog has a private constructor and a static method that creates it,
 * shows it with ShowDialog, and reads its private controls before the using block disposes it.
 * Cancel gives null, or false for PictureDialog. FindReplaceDialog is built publicly around an
 * HtmlEditorControl and passes each button click to it. It hides rather than closes, so the same
 * instance and its typed text can be shown again.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace quavitra
{
  /// <summary>Asks one line of text (hyperlink address, bookmark name).</summary>
  internal class InputDialog : Form
  {
    /// <summary>
    /// Read by Ask after ShowDialog returns; the value passed in is shown pre-filled.
    /// </summary>
    private TextBox _box = new TextBox();

    private InputDialog(string title, string prompt, string value)
    {
      Text = title;
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MinimizeBox = MaximizeBox = false;
      StartPosition = FormStartPosition.CenterParent;
      ClientSize = new Size(380, 100);
      Label l = new Label { Text = prompt, Location = new Point(10, 12), AutoSize = true };
      _box.Location = new Point(10, 34); _box.Width = 360; _box.Text = value;
      Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(214, 66) };
      Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(295, 66) };
      Controls.AddRange(new Control[] { l, _box, ok, cancel });
      AcceptButton = ok; CancelButton = cancel;
    }

    /// <summary>The text entered, or null on Cancel.</summary>
    public static string Ask(IWin32Window owner, string title, string prompt, string value)
    {
      // The text is read inside the using block, before Dispose; OK on an empty box returns "",
      // not null, so callers can tell an empty entry from Cancel.
      using (InputDialog d = new InputDialog(title, prompt, value))
        return d.ShowDialog(owner) == DialogResult.OK ? d._box.Text : null;
    }
  }

  /// <summary>Offers a list of names (the page's bookmarks).</summary>
  internal class ListDialog : Form
  {
    private ListBox _list = new ListBox();

    private ListDialog(string title, string prompt, IEnumerable<string> items)
    {
      Text = title;
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MinimizeBox = MaximizeBox = false;
      StartPosition = FormStartPosition.CenterParent;
      ClientSize = new Size(300, 240);
      Label l = new Label { Text = prompt, Location = new Point(10, 10), AutoSize = true };
      _list.Location = new Point(10, 30); _list.Size = new Size(280, 160);
      foreach (string s in items) _list.Items.Add(s);
      // Preselecting the first item lets Enter accept it at once; an empty list leaves nothing
      // selected, and Choose then returns null even on OK.
      if (_list.Items.Count > 0) _list.SelectedIndex = 0;
      Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(134, 204) };
      Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(215, 204) };
      // Setting DialogResult on a modal form closes it, so a double-click accepts the item like
      // OK.
      _list.DoubleClick += delegate { DialogResult = DialogResult.OK; };
      Controls.AddRange(new Control[] { l, _list, ok, cancel });
      AcceptButton = ok; CancelButton = cancel;
    }

    public static string Choose(IWin32Window owner, string title, string prompt, IEnumerable<string> items)
    {
      using (ListDialog d = new ListDialog(title, prompt, items))
        return d.ShowDialog(owner) == DialogResult.OK && d._list.SelectedItem != null ? (string)d._list.SelectedItem : null;
    }
  }

  /// <summary>A grid of characters to insert.</summary>
  internal class SymbolDialog : Form
  {
    private const string Symbols = "©®™§¶†‡•…‰′″‹›«»–—‘’“”€£¥¢¤°±×÷µ¼½¾¹²³ªº¡¿ÀÁÂÃÄÅÆÇÈÉÊËÌÍÎÏÐÑÒÓÔÕÖØÙÚÛÜÝÞßàáâãäåæçèéêëìíîïðñòóôõöøùúûüýþÿαβγδεζηθλμπσφψωΩ←↑→↓↔⇒⇔∞≈≠≤≥√∑∏∂∫♠♣♥♦";
    /// <summary>
    /// Set by the clicked symbol button; stays null when the dialog is cancelled.
    /// </summary>
    private string _chosen;

    private SymbolDialog()
    {
      Text = "Insert Symbol";
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MinimizeBox = MaximizeBox = false;
      StartPosition = FormStartPosition.CenterParent;
      const int cols = 16, size = 28;
      // Ceiling division, e.g. 40 symbols give (40 + 15) / 16 = 3 rows; the extra 60 pixels of
      // height hold the Cancel button row.
      int rows = (Symbols.Length + cols - 1) / cols;
      ClientSize = new Size(cols * size + 20, rows * size + 60);
      for (int i = 0; i < Symbols.Length; i++)
      {
        // Button i sits in column i % 16 and row i / 16, e.g. i = 17 lands at (10 + 28, 10 + 28) =
        // (38, 38).
        Button b = new Button { Text = Symbols[i].ToString(), Size = new Size(size, size), Location = new Point(10 + (i % cols) * size, 10 + (i / cols) * size), Font = new Font("Arial", 10f) };
        // The sender's text is used, not the loop variable, and setting DialogResult closes the
        // dialog with that symbol.
        b.Click += delegate(object s, EventArgs e) { _chosen = ((Button)s).Text; DialogResult = DialogResult.OK; };
        Controls.Add(b);
      }
      // Placed from the already computed ClientSize, so it stays in the bottom-right corner
      // whatever the row count.
      Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(ClientSize.Width - 90, ClientSize.Height - 36) };
      Controls.Add(cancel);
      CancelButton = cancel;
    }

    public static string Choose(IWin32Window owner)
    {
      using (SymbolDialog d = new SymbolDialog())
        return d.ShowDialog(owner) == DialogResult.OK ? d._chosen : null;
    }
  }

  /// <summary>Find and Replace on the design surface (modeless).</summary>
  internal class FindReplaceDialog : Form
  {
    /// <summary>
    /// Every button passes the current find text, replacement and case flag to this editor.
    /// </summary>
    private HtmlEditorControl _editor;
    private TextBox _find = new TextBox(), _replace = new TextBox();
    private CheckBox _case = new CheckBox { Text = "Match case", AutoSize = true };
    private Label _replaceLabel = new Label { Text = "Replace with:", AutoSize = true };
    private Button _findNext = new Button { Text = "Find Next" }, _replaceOne = new Button { Text = "Replace" },
      _replaceAll = new Button { Text = "Replace All" }, _close = new Button { Text = "Close" };

    public FindReplaceDialog(HtmlEditorControl editor)
    {
      _editor = editor;
      FormBorderStyle = FormBorderStyle.FixedToolWindow;
      StartPosition = FormStartPosition.CenterParent;
      ShowInTaskbar = false;
      ClientSize = new Size(400, 130);
      Controls.Add(new Label { Text = "Find what:", Location = new Point(10, 14), AutoSize = true });
      _find.SetBounds(100, 10, 190, 22);
      _replaceLabel.Location = new Point(10, 44);
      _replace.SetBounds(100, 40, 190, 22);
      _case.Location = new Point(100, 72);
      _findNext.SetBounds(305, 8, 85, 25);
      _replaceOne.SetBounds(305, 38, 85, 25);
      _replaceAll.SetBounds(305, 68, 85, 25);
      _close.SetBounds(305, 98, 85, 25);
      Controls.AddRange(new Control[] { _find, _replaceLabel, _replace, _case, _findNext, _replaceOne, _replaceAll, _close });
      AcceptButton = _findNext;
      CancelButton = _close;
      // A false result from the editor means no match, reported by NotFound.
      _findNext.Click += delegate { if (!_editor.FindNext(_find.Text, _case.Checked)) NotFound(); };
      _replaceOne.Click += delegate { if (!_editor.ReplaceSelection(_find.Text, _replace.Text, _case.Checked)) NotFound(); };
      _replaceAll.Click += delegate
      {
        // Replace All always reports its count, 0 included, instead of the not-found message.
        int n = _editor.ReplaceAll(_find.Text, _replace.Text, _case.Checked);
        MessageBox.Show(this, n + " replacement(s) made.", Text);
      };
      _close.Click += delegate { Hide(); };
      // A close from the title bar or Esc is turned into a hide, so the form survives for the next
      // search; closes for other reasons go through.
      FormClosing += delegate(object s, FormClosingEventArgs e) { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Hide(); } };
    }

    public string FindText { get { return _find.Text; } set { _find.Text = value; } }

    /// <summary>
    /// Switches the one form between modes: the replace box, its label and both replace buttons
    /// show only in Replace mode, while Find Next, Match case and Close stay in both.
    /// </summary>
    public void ShowReplace(bool replace)
    {
      Text = replace ? "Replace" : "Find";
      _replaceLabel.Visible = _replace.Visible = _replaceOne.Visible = _replaceAll.Visible = replace;
    }

    private void NotFound()
    {
      MessageBox.Show(this, "\"" + _find.Text + "\" was not found.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
    }
  }
}

namespace quavitra
{
  /// <summary>The picture's file, alternate text, size, border and alignment.</summary>
  internal class PictureDialog : Form
  {
    /// <summary>
    /// Carries the picture's attributes as strings into and out of Edit; fields start as "", and
    /// Align must not be null because the constructor lowercases it.
    /// </summary>
    public class Picture { public string Source = "", Alt = "", Width = "", Height = "", Border = "", Align = ""; }

    private TextBox _src = new TextBox(), _alt = new TextBox(), _w = new TextBox(), _h = new TextBox(), _border = new TextBox();
    private ComboBox _align = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };

    private PictureDialog(Picture p, string folder)
    {
      Text = "Picture";
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MinimizeBox = MaximizeBox = false;
      StartPosition = FormStartPosition.CenterParent;
      ClientSize = new Size(420, 230);
      int y = 12;
      // Row adds 30 to y each time, starting at 12, so the six rows sit at y = 12, 42, 72, 102,
      // 132 and 162, clear of the buttons at 195.
      Row("Picture source:", _src, ref y, 222);
      Button browse = new Button { Text = "Browse...", Location = new Point(335, 10), Width = 75 };
      browse.Click += delegate
      {
        using (OpenFileDialog d = new OpenFileDialog())
        {
          d.Title = "Insert Picture";
          d.Filter = "Pictures (*.gif;*.jpg;*.jpeg;*.png;*.bmp)|*.gif;*.jpg;*.jpeg;*.png;*.bmp|All files (*.*)|*.*";
          // The folder seeds the start directory only when it exists.
          if (folder != null && System.IO.Directory.Exists(folder)) d.InitialDirectory = folder;
          // The picked file's full path replaces the source text; cancelling keeps the old text.
          if (d.ShowDialog(this) == DialogResult.OK) _src.Text = d.FileName;
        }
      };
      Row("Alternate text:", _alt, ref y, 300);
      Row("Width:", _w, ref y, 60);
      Row("Height:", _h, ref y, 60);
      Row("Border:", _border, ref y, 60);
      _align.Items.AddRange(new object[] { "", "left", "right", "top", "middle", "bottom" });
      Row("Alignment:", _align, ref y, 100);
      _src.Text = p.Source; _alt.Text = p.Alt; _w.Text = p.Width; _h.Text = p.Height; _border.Text = p.Border;
      // Matching ignores case, so "LEFT" selects "left", while a value not listed, such as
      // "center", selects the empty entry and is dropped on OK.
      _align.SelectedItem = _align.Items.Contains(p.Align.ToLowerInvariant()) ? p.Align.ToLowerInvariant() : "";
      Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(254, 195) };
      Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(335, 195) };
      Controls.Add(ok); Controls.Add(cancel); Controls.Add(browse);
      AcceptButton = ok; CancelButton = cancel;
    }

    /// <summary>
    /// Puts the label 3 pixels lower than the control so their text lines up, and places the
    /// control at x = 105.
    /// </summary>
    private void Row(string label, Control c, ref int y, int width)
    {
      Controls.Add(new Label { Text = label, Location = new Point(10, y + 3), AutoSize = true });
      c.Location = new Point(105, y);
      c.Width = width;
      Controls.Add(c);
      y += 30;
    }

    /// <summary>Shows the dialog; true on OK, with the picture's fields filled in.</summary>
    public static bool Edit(IWin32Window owner, Picture p, string folder)
    {
      using (PictureDialog d = new PictureDialog(p, folder))
      {
        // On Cancel p is left untouched.
        if (d.ShowDialog(owner) != DialogResult.OK) return false;
        // Every field but Alt is trimmed; alternate text keeps its spaces as typed.
        p.Source = d._src.Text.Trim(); p.Alt = d._alt.Text; p.Width = d._w.Text.Trim(); p.Height = d._h.Text.Trim();
        // With no item selected the alignment is stored as "".
        p.Border = d._border.Text.Trim(); p.Align = (string)d._align.SelectedItem ?? "";
        return true;
      }
    }
  }
}
