/*
 * An editable, self-drawn view of an HTML page kept as an HtmlAgilityPack DOM. Every load goes
 * through ParseInto and then AfterLoad, which clears the undo history and raises ReadyStateChanged
 * later through the message queue. Every edit sits between BeginChange, which stores the whole
 * page source for Undo, and EndChange, which marks the page dirty and raises ContentChanged and
 * then SelectionChanged. The selection is an anchor and caret TextPos pair, plus an element picked
 * as a whole. Painting and caret movement both read the layout lists of boxes, text runs and caret
 * stops that EnsureLayout builds.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using HtmlAgilityPack;
using HtmlDocument = HtmlAgilityPack.HtmlDocument;

namespace quavitra
{
  /// <summary>
  /// WYSIWYG surface of an HTML page. No browser engine runs here, so the page is kept as an
  /// HtmlAgilityPack DOM: every command works on that DOM and the surface draws it plainly.
  /// </summary>
  public partial class HtmlEditorControl : ScrollableControl
  {
    /// <summary>
    /// Raised only through BeginInvoke after a load, so handlers run after LoadDocument, LoadUrl or
    /// NewPage has returned.
    /// </summary>
    public event ReadyStateChangedHandler ReadyStateChanged;
    public event EventHandler SelectionChanged;
    public event EventHandler ContentChanged;

    /// <summary>
    /// Its BackColor is the page background when the body sets none, and white is used when that is
    /// empty too.
    /// </summary>
    private ComposeSettings _compose = new ComposeSettings();
    private bool _designMode;
    private bool _readyPending;
    /// <summary>
    /// Flipped by the blink timer and set back to true on every selection move, so the caret shows
    /// at once after it moves.
    /// </summary>
    private bool _caretOn = true;
    private Timer _blink;
    /// <summary>
    /// Set by a left press on text and cleared on mouse up; while it is set, mouse moves shift only
    /// the caret and the anchor stays.
    /// </summary>
    private bool _dragging;

    /// <summary>
    /// An undo entry keeps the full page source, not a difference, so restoring one reparses the
    /// whole page and rebuilds the positions from character places.
    /// </summary>
    private class Snapshot { public string Html; public int Anchor, Caret; public bool Typing; }
    /// <summary>
    /// Oldest entry first, capped at 100 by BeginChange; any new change empties the redo list.
    /// </summary>
    private List<Snapshot> _undo = new List<Snapshot>();
    private List<Snapshot> _redo = new List<Snapshot>();
    /// <summary>
    /// Let a run of key presses of one kind (typing or deleting) share one undo entry.
    /// </summary>
    private bool _lastWasTyping, _lastWasDeleting;

    /// <summary>
    /// Static, so every editor instance shares them; Paste uses the HTML only while the system
    /// clipboard text still equals the copied text.
    /// </summary>
    private static string _clipHtml, _clipText;

    public ComposeSettings DefaultComposeSettings { get { return _compose; } }
    public string ReadyState { get; private set; }
    public string FileName { get; set; }
    public bool Dirty { get; set; }
    public bool IsLoaded { get; set; }
    public Form ContainerControl { get; set; }
    public string Charset { get; set; }
    public EncodingType DocumentEncoding { get; set; }
    public EncodingType DefaultPreamble { get; set; }
    public bool IsAutoCompleteEnabled { get; set; }
    public bool IgnoreSelectionChange { get; set; }

    /// <summary>True: the page can be edited; false: preview, read-only.</summary>
    public bool IsDesignMode
    {
      get { return _designMode; }
      // Repaints because the caret is drawn only in design mode.
      set { _designMode = value; Invalidate(); }
    }

    public HtmlEditorControl()
    {
      // Stays "uninitialized" until the first AfterLoad sets "complete".
      ReadyState = "uninitialized";
      // All drawing is done in OnPaint with double buffering; Selectable lets the control take
      // focus and keys, and StandardDoubleClick drives the word selection in OnDoubleClick.
      SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer
        | ControlStyles.Selectable | ControlStyles.ResizeRedraw | ControlStyles.StandardDoubleClick, true);
      AutoScroll = true;
      BackColor = Color.White;
      Cursor = Cursors.IBeam;
      // A DOM exists before any load; AfterLoad is not called here, so no ReadyStateChanged is
      // raised.
      ParseInto("");
      // The timer runs only while the control has focus (OnGotFocus and OnLostFocus start and stop
      // it).
      _blink = new Timer { Interval = 530 };
      // Only the small rectangle around the caret is repainted on each tick.
      _blink.Tick += delegate { _caretOn = !_caretOn; if (Focused && _designMode) InvalidateCaret(); };
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && _blink != null) { _blink.Dispose(); _blink = null; }
      base.Dispose(disposing);
    }

    #region Document

    /// <summary>An empty page; the file name is set to "" so that a later Save asks for one.</summary>
    public void NewPage()
    {
      ParseInto("<html><head><title></title></head><body></body></html>");
      FileName = "";
      AfterLoad();
    }

    public void LoadDocument(string html)
    {
      ParseInto(html);
      AfterLoad();
    }

    /// <summary>Loads a page file (the preview of a saved page, the MultimediaExplorer popup).</summary>
    public void LoadUrl(string path)
    {
      string html;
      try
      {
        string p = path;
        if (p.StartsWith("file:///")) p = Uri.UnescapeDataString(p.Substring(8));
        string ext = Path.GetExtension(p).ToLowerInvariant();
        if (".png .jpg .jpeg .gif .bmp .ico .tif .tiff".Split(' ').Contains(ext))
          html = "<html><body><img src=\"" + Encode(Path.GetFileName(p)) + "\"></body></html>";   // a browser shows a picture file as the picture
        else if (".htm .html .xhtml .hta .shtml .asp .aspx .php".Split(' ').Contains(ext) || ext.Length == 0)
        {
          // The true argument lets HtmlAgilityPack choose the encoding from a byte order mark.
          HtmlDocument d = new HtmlDocument();
          d.Load(p, true);
          html = d.DocumentNode.OuterHtml;
        }
        else
        {
          // Any other file is sniffed on its first 8192 bytes at most: a zero byte means binary,
          // shown as name and size; otherwise the whole file is shown as preformatted text.
          byte[] head = new byte[Math.Min(8192, new FileInfo(p).Length)];
          using (FileStream fs = File.OpenRead(p)) fs.Read(head, 0, head.Length);
          html = Array.IndexOf(head, (byte)0) >= 0
            ? "<html><body><p>" + Encode(Path.GetFileName(p)) + " (" + new FileInfo(p).Length + " bytes)</p></body></html>"
            : "<html><body><pre>" + Encode(File.ReadAllText(p)) + "</pre></body></html>";
        }
        // Set only on success; on failure the old FileName stays and an error page is shown.
        FileName = p;
      }
      catch (Exception ex)
      {
        // Any failure becomes a one-paragraph page with the message, so no exception reaches the
        // caller.
        html = "<html><body><p>" + Encode(ex.Message) + "</p></body></html>";
      }
      ParseInto(html);
      AfterLoad();
    }

    public string GetDocumentSource()
    {
      return WriteSource();
    }

    private void AfterLoad()
    {
      // Per-page state is reset: the undo and redo lists are emptied so Undo cannot reach the
      // previous page, Dirty is false, the view goes to the top and the layout is marked stale.
      _images.Clear();
      _undo.Clear(); _redo.Clear(); _lastWasTyping = false;
      Dirty = false;
      ReadyState = "complete";
      AutoScrollPosition = new Point(0, 0);
      _layoutValid = false;
      Invalidate();
      // Only after all state is set, so handlers see ReadyState "complete".
      RaiseReadyLater();
      if (SelectionChanged != null) SelectionChanged(this, EventArgs.Empty);
    }

    /// <summary>ReadyStateChanged comes after the load call has returned, as with a browser document.</summary>
    private void RaiseReadyLater()
    {
      // Without a window handle BeginInvoke cannot post, so the event is flagged and
      // OnHandleCreated posts it once the handle exists.
      if (IsHandleCreated)
        BeginInvoke(new MethodInvoker(RaiseReady));
      else
        _readyPending = true;
    }

    private void RaiseReady()
    {
      if (ReadyStateChanged != null) ReadyStateChanged(this, new ReadyStateChangedEventArgs(ReadyState));
    }

    protected override void OnHandleCreated(EventArgs e)
    {
      base.OnHandleCreated(e);
      if (_readyPending)
      {
        _readyPending = false;
        BeginInvoke(new MethodInvoker(RaiseReady));
      }
    }

    #endregion

    #region Change bookkeeping

    /// <summary>Keeps the page as it is before a change, for Undo.</summary>
    internal void BeginChange(bool typing = false, bool deleting = false)
    {
      // An earlier change may have left caret or anchor on a node no longer in the DOM; the caret
      // is then replaced by Repair's result and the anchor collapses onto it.
      if (Texts.Count > 0 && (IndexOf(_caret.Node) < 0 || !IsAncestor(_doc.DocumentNode, _caret.Node))) { _caret = Repair(_caret); _anchor = _caret; }
      if (Texts.Count > 0 && (IndexOf(_anchor.Node) < 0 || !IsAncestor(_doc.DocumentNode, _anchor.Node))) _anchor = _caret;
      // Coalescing: typing "abc" as three TypeText calls pushes one snapshot on the first call and
      // returns here on the next two, so one Undo removes all three letters; a switch from typing
      // to Backspace changes the deleting flag and starts a new entry.
      if (typing && _lastWasTyping && _lastWasDeleting == deleting && _undo.Count > 0) return;
      _lastWasDeleting = deleting;
      // The snapshot is taken before the change, with positions kept as character places because
      // node references do not survive a reparse.
      _undo.Add(new Snapshot { Html = WriteSource(), Anchor = ToGlobal(_anchor), Caret = ToGlobal(_caret) });
      if (_undo.Count > 100) _undo.RemoveAt(0);
      // A new change ends the redo branch.
      _redo.Clear();
      _lastWasTyping = typing;
    }

    internal void EndChange()
    {
      // Order: the DOM bookkeeping is refreshed first, then Dirty and the repaint, then
      // ContentChanged, then SelectionChanged through OnSelectionMoved.
      DomChanged();
      Dirty = true;
      Invalidate();
      if (ContentChanged != null) ContentChanged(this, EventArgs.Empty);
      OnSelectionMoved();
    }

    internal void OnSelectionMoved()
    {
      // The caret is drawn solid right after any move instead of waiting for the next blink.
      _caretOn = true;
      Invalidate();
      if (SelectionChanged != null) SelectionChanged(this, EventArgs.Empty);
    }

    /// <summary>Runs a change that keeps the text: the selection is kept by character places.</summary>
    internal void ChangeKeepingSelection(Action change)
    {
      BeginChange();
      // The change must not alter the text, so the places still fit afterwards, e.g. a caret at
      // place 12 before a run is wrapped in <b> is at place 12 after it.
      int a = ToGlobal(_anchor), c = ToGlobal(_caret);
      HtmlNode sel = _selectedElement;
      change();
      DomChanged();
      _anchor = FromGlobal(a); _caret = FromGlobal(c);
      // The picked element is kept only if the change left it in the DOM.
      if (sel != null && IsAncestor(_doc.DocumentNode, sel)) _selectedElement = sel;
      EndChange();
    }

    private void Restore(Snapshot s)
    {
      // Reparsing makes all node references new, so anchor and caret are rebuilt from the stored
      // places; EndChange marks the page dirty even when this returns to the saved state.
      ParseInto(s.Html);
      _anchor = FromGlobal(s.Anchor);
      _caret = FromGlobal(s.Caret);
      // The next key press then starts a fresh undo entry instead of joining one that has been
      // undone.
      _lastWasTyping = false;
      EndChange();
    }

    #endregion

    #region Edit commands

    public void Undo()
    {
      if (_undo.Count == 0) return;
      Snapshot s = _undo[_undo.Count - 1];
      _undo.RemoveAt(_undo.Count - 1);
      // The current state goes to the redo list before restoring; Redo mirrors this into the undo
      // list, and neither goes through BeginChange.
      _redo.Add(new Snapshot { Html = WriteSource(), Anchor = ToGlobal(_anchor), Caret = ToGlobal(_caret) });
      Restore(s);
    }

    public void Redo()
    {
      if (_redo.Count == 0) return;
      Snapshot s = _redo[_redo.Count - 1];
      _redo.RemoveAt(_redo.Count - 1);
      _undo.Add(new Snapshot { Html = WriteSource(), Anchor = ToGlobal(_anchor), Caret = ToGlobal(_caret) });
      Restore(s);
    }

    public void Copy()
    {
      if (!HasSelection && _selectedElement == null) return;
      // A picked element without a text selection is copied as its outer HTML with empty plain
      // text.
      if (_selectedElement != null && !HasSelection)
      {
        _clipHtml = _selectedElement.OuterHtml;
        _clipText = "";
      }
      else
      {
        _clipHtml = HtmlBetween(SelStart, SelEnd);
        _clipText = TextBetween(SelStart, SelEnd);
      }
      // A failing system clipboard is ignored; the internal copy above still serves Paste.
      try
      {
        DataObject d = new DataObject();
        d.SetData(DataFormats.UnicodeText, _clipText);
        d.SetData(DataFormats.Html, _clipHtml);
        // The true argument keeps the data on the clipboard after the program exits.
        Clipboard.SetDataObject(d, true);
      }
      catch (Exception) { }
    }

    public void Cut()
    {
      if (!HasSelection && _selectedElement == null) return;
      Copy();
      DeleteSelection();
    }

    public void Paste()
    {
      string text = null;
      try { if (Clipboard.ContainsText()) text = Clipboard.GetText(); } catch (Exception) { }
      string html = null;
      // The internal HTML is used only if the system clipboard has no text or the same text as
      // copied; text another program put there wins and is pasted as plain text.
      if (_clipHtml != null && (text == null || text == _clipText)) html = _clipHtml;
      if (html == null && text == null) return;
      BeginChange();
      RemoveSelected();
      if (html != null) PasteHtml(html);
      else
      {
        // Each line break splits the block as Enter does, e.g. "a\r\nb" inserts "a", splits, then
        // inserts "b".
        string[] lines = text.Replace("\r\n", "\n").Split('\n');
        for (int i = 0; i < lines.Length; i++)
        {
          if (i > 0) _caret = SplitBlockAt(_caret);
          if (lines[i].Length > 0) _caret = InsertTextAt(_caret, lines[i]);
        }
        _anchor = _caret;
      }
      EndChange();
    }

    private void PasteHtml(string html)
    {
      HtmlDocument d = new HtmlDocument();
      // Wrapping in body makes the fragment parse as body content whatever it starts with.
      d.LoadHtml("<body>" + html + "</body>");
      HtmlNode b = d.DocumentNode.SelectSingleNode("//body");
      // Text in the editor DOM is held decoded, so entities such as &amp; become plain characters
      // before insertion.
      foreach (HtmlNode t in b.Descendants().Where(IsText).ToList()) SetText(t, HtmlEntity.DeEntitize(TextOf(t)));
      // parts of table rows copied without their table go in as their contents
      foreach (HtmlNode x in b.Descendants().Where(n => "td th tr tbody thead tfoot caption".Split(' ').Contains(n.Name) && Ancestor(n, "table") == null).ToList())
      {
        // A loose cell or row is unwrapped: its children move before it, and a cell leaves a
        // space, so copied cells "a" and "b" paste as "a b".
        foreach (HtmlNode ch in x.ChildNodes.ToList()) { ch.Remove(); x.ParentNode.InsertBefore(ch, x); }
        if (x.Name == "td" || x.Name == "th") x.ParentNode.InsertBefore(d.CreateTextNode(" "), x);
        x.Remove();
      }
      // Whitespace-only text beside a block (its previous sibling, or the next if none) is
      // dropped.
      List<HtmlNode> nodes = b.ChildNodes.Where(n => !(IsText(n) && TextOf(n).Trim().Length == 0 && IsBlock(n.PreviousSibling ?? n.NextSibling))).ToList();
      // Tables and horizontal rules stay whole even when they are the only node.
      if (nodes.Count == 1 && IsBlock(nodes[0]) && !nodes[0].ChildNodes.Any(IsBlock) && nodes[0].Name != "table" && nodes[0].Name != "hr")
        nodes = nodes[0].ChildNodes.ToList();     // one paragraph: its text goes in at the caret
      HtmlNode block = BlockOf(_caret.Node);
      // In a container block the limit is the child of that block on the caret's path; otherwise
      // it is the block itself.
      HtmlNode limit = block == null ? null : IsContainerBlock(block) ? ChildOn(block, _caret.Node) : block;
      // Block content is not put inside a text run: the caret's block is split at the limit and
      // copies go after its first half, the caret landing at the start of the second half.
      if (nodes.Any(IsBlock) && limit != null && !IsText(limit))
      {
        // paragraphs go between the two halves of the caret's paragraph (or inline run)
        HtmlNode after = SplitTree(_caret, limit);
        HtmlNode prev = limit;
        foreach (HtmlNode n in nodes) { HtmlNode copy = n.CloneNode(true); prev.ParentNode.InsertAfter(copy, prev); prev = copy; }
        DomChanged();
        HtmlNode t0 = after.Descendants().FirstOrDefault(IsText);
        // The second half may hold no text, so an empty text node is added to give the caret a
        // place.
        if (t0 == null) { t0 = _doc.CreateTextNode(""); after.AppendChild(t0); }
        _caret = _anchor = new TextPos(t0, 0);
        return;
      }
      // Inline content: the caret's text node is split at its offset and copies go in before the
      // right half, where the caret then sits.
      HtmlNode right = SplitText(_caret.Node, _caret.Offset);
      HtmlNode last = null;
      foreach (HtmlNode n in nodes)
      {
        HtmlNode copy = n.CloneNode(true);
        right.ParentNode.InsertBefore(copy, right);
        last = copy;
      }
      DomChanged();
      _caret = _anchor = new TextPos(right, 0);
    }

    /// <summary>Removes the selected text, or the picked element.</summary>
    private void RemoveSelected()
    {
      // The picked element is replaced by an empty text node so that the caret has a place where
      // it was.
      if (_selectedElement != null && !HasSelection)
      {
        HtmlNode el = _selectedElement;
        _selectedElement = null;
        HtmlNode next = el.NextSibling;
        HtmlNode t = _doc.CreateTextNode("");
        el.ParentNode.ReplaceChild(t, el);
        DomChanged();
        _anchor = _caret = new TextPos(t, 0);
        return;
      }
      if (!HasSelection) return;
      // DeleteRange returns the place where the range was, which becomes the collapsed selection.
      TextPos p = DeleteRange(SelStart, SelEnd);
      _anchor = _caret = p;
    }

    public void DeleteSelection()
    {
      if (!HasSelection && _selectedElement == null) return;
      BeginChange();
      RemoveSelected();
      EndChange();
    }

    public void SelectAll()
    {
      Select(FirstPos(), LastPos());
    }

    public string SelectionText()
    {
      if (!HasSelection) return string.Empty;
      return TextBetween(SelStart, SelEnd);
    }

    public bool CommandCopyEnabled() { return HasSelection || _selectedElement != null; }
    /// <summary>
    /// Editing and inserting need design mode; Copy also works in the read-only preview.
    /// </summary>
    public bool CommandCutEnabled() { return _designMode && (HasSelection || _selectedElement != null); }
    public bool CommandPasteEnabled()
    {
      if (!_designMode) return false;
      if (_clipHtml != null) return true;
      try { return Clipboard.ContainsText(); } catch (Exception) { return false; }
    }
    public bool CommandUndoEnabled() { return _designMode && _undo.Count > 0; }
    public bool CommandRedoEnabled() { return _designMode && _redo.Count > 0; }
    public bool CommandInsertPictureEnabled() { return _designMode && !_caret.IsEmpty; }
    public bool CommandInsertHorizontalLineEnabled() { return _designMode && !_caret.IsEmpty; }
    public bool CommandInsertHyperlinkEnabled() { return _designMode && !_caret.IsEmpty; }
    public bool FormatEnabled() { return _designMode && !_caret.IsEmpty; }

    /// <summary>The tag of an element picked as a whole (an image), "" otherwise.</summary>
    public string GetSelectionControlTag()
    {
      // E.g. "IMG" for a picked image.
      return _selectedElement == null ? string.Empty : _selectedElement.Name.ToUpperInvariant();
    }

    /// <summary>Types text at the caret, replacing the selection (what a key press does).</summary>
    internal void TypeText(string s)
    {
      BeginChange(true);
      // Replacing a selection keeps the following key presses in this same undo entry.
      if (HasSelection || _selectedElement != null) { RemoveSelected(); _lastWasTyping = true; }
      // Character by character, each insert returning the caret after the text it added.
      foreach (char ch in s) _caret = InsertTextAt(_caret, ch.ToString());
      _anchor = _caret;
      EndChange();
    }

    internal void Backspace()
    {
      // With a selection, Backspace is a plain delete with its own undo entry.
      if (HasSelection || _selectedElement != null) { DeleteSelection(); return; }
      TextPos c = _caret;
      if (c.IsEmpty) return;
      BeginChange(true, true);
      if (c.Offset > 0)
        _caret = DeleteRange(new TextPos(c.Node, c.Offset - 1), c);
      else
      {
        int i = IndexOf(c.Node);
        if (i > 0)
        {
          HtmlNode prev = Texts[i - 1];
          // The two text nodes are on one run when this node's place directly follows the previous
          // node's end; e.g. prev "ab" at place 0 and this node at 2 deletes "b", while at 3 (a
          // gap, which FindNext treats as a line break) the range from prev's end to the caret is
          // deleted, joining the two.
          bool sameLine = _textStart[i] == _textStart[i - 1] + TextOf(prev).Length;
          int len = TextOf(prev).Length;
          if (sameLine && len > 0)
            _caret = DeleteRange(new TextPos(prev, len - 1), new TextPos(prev, len));
          else
            _caret = DeleteRange(new TextPos(prev, len), c);
        }
      }
      _anchor = _caret;
      EndChange();
    }

    internal void DeleteForward()
    {
      if (HasSelection || _selectedElement != null) { DeleteSelection(); return; }
      TextPos c = _caret;
      if (c.IsEmpty) return;
      BeginChange(true, true);
      int len = TextOf(c.Node).Length;
      if (c.Offset < len)
        DeleteRange(c, new TextPos(c.Node, c.Offset + 1));
      else
      {
        int i = IndexOf(c.Node);
        if (i >= 0 && i + 1 < Texts.Count)
        {
          HtmlNode next = Texts[i + 1];
          // Same test as in Backspace, looking forward: one run deletes the next node's first
          // character, a gap joins the next line onto this one.
          bool sameLine = _textStart[i + 1] == _textStart[i] + len;
          if (sameLine && TextOf(next).Length > 0)
            DeleteRange(new TextPos(next, 0), new TextPos(next, 1));
          else
            DeleteRange(c, new TextPos(next, 0));
        }
      }
      // Forward delete removes text after the caret, so the caret stays where it was.
      _anchor = _caret = c;
      EndChange();
    }

    internal void PressEnter()
    {
      BeginChange();
      RemoveSelected();
      // SplitBlockAt returns the start of the new second half, where the caret goes.
      _caret = _anchor = SplitBlockAt(_caret);
      EndChange();
    }

    #endregion

    #region Find and replace

    private FindReplaceDialog _find;

    public void ShowFindDialog() { FindReplacePrompt(false); }

    public void FindReplacePrompt(bool replace)
    {
      // One dialog is reused, and built again after it has been closed.
      if (_find == null || _find.IsDisposed) _find = new FindReplaceDialog(this);
      _find.ShowReplace(replace);
      if (HasSelection) _find.FindText = SelectionText();
      // Owned by the container form, or by the form holding this control, so it stays above it.
      if (!_find.Visible) _find.Show(ContainerControl ?? FindForm());
      _find.Activate();
    }

    /// <summary>Selects the next match after the selection; false when there is none.</summary>
    internal bool FindNext(string what, bool matchCase)
    {
      if (string.IsNullOrEmpty(what)) return false;
      StringBuilder all = new StringBuilder();
      List<HtmlNode> l = Texts;
      for (int i = 0; i < l.Count; i++)
      {
        while (all.Length < _textStart[i]) all.Append('\n');
        all.Append(TextOf(l[i]).Replace('\u00a0', ' '));
      }
      // Searching from the selection end makes repeated calls move forward; with nothing after it,
      // the search wraps to the start.
      int from = _caret.IsEmpty ? 0 : ToGlobal(SelEnd);
      StringComparison cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
      // Math.Min keeps the start index inside the string.
      int at = all.ToString().IndexOf(what, Math.Min(from, all.Length), cmp);
      if (at < 0) at = all.ToString().IndexOf(what, 0, cmp);
      if (at < 0) return false;
      SelectGlobal(at, at + what.Length);
      ScrollToCaret();
      return true;
    }

    internal bool ReplaceSelection(string what, string with, bool matchCase)
    {
      // The selection is replaced only if it equals the search text under the case rule; otherwise
      // this only finds the next match.
      if (HasSelection && string.Compare(SelectionText(), what, !matchCase) == 0)
      {
        BeginChange();
        RemoveSelected();
        if (with.Length > 0) _caret = InsertTextAt(_caret, with);
        _anchor = _caret;
        EndChange();
      }
      return FindNext(what, matchCase);
    }

    internal int ReplaceAll(string what, string with, bool matchCase)
    {
      int n = 0;
      // Collapsing the selection at place 0 makes the first search start at the top.
      SelectGlobal(0, 0);
      int guard = 0;
      HashSet<int> seen = new HashSet<int>();
      // FindNext wraps round, so the loop ends once a match starts at a place already replaced, or
      // after 10000 rounds; each replacement is its own undo entry.
      while (FindNext(what, matchCase) && guard++ < 10000)
      {
        int g = ToGlobal(SelStart);
        if (n > 0 && seen.Contains(g)) break;
        BeginChange();
        RemoveSelected();
        if (with.Length > 0) _caret = InsertTextAt(_caret, with);
        _anchor = _caret;
        EndChange();
        seen.Add(g);
        n++;
      }
      return n;
    }

    #endregion

    #region Painting

    protected override void OnResize(EventArgs e)
    {
      base.OnResize(e);
      // Line breaking depends on the width, so the layout is rebuilt.
      _layoutValid = false;
      Invalidate();
    }

    private void InvalidateCaret()
    {
      // Without a stop for the caret the whole control is repainted; otherwise only a 5-pixel-wide
      // strip around the caret line, shifted by the scroll offset.
      Stop s = StopFor(_caret);
      if (s == null) { Invalidate(); return; }
      Invalidate(new Rectangle((int)s.X - 2 + AutoScrollPosition.X, (int)s.Y - 1 + AutoScrollPosition.Y, 5, (int)s.H + 3));
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      try { PaintPage(e); }
      catch (Exception ex)
      {
        // a page the plain layout cannot take must not stop the program at every repaint
        e.Graphics.ResetTransform();
        e.Graphics.DrawString("The page cannot be shown: " + ex.Message, Font, Brushes.Red, 10, 10);
      }
    }

    private void PaintPage(PaintEventArgs e)
    {
      EnsureLayout();
      Graphics g = e.Graphics;
      // Body bgcolor attribute first, then its style background-color, then the compose setting,
      // then white.
      Color bg = BodyBackColor();
      g.Clear(bg);
      // Shifting by the scroll offset lets boxes and runs be drawn in page coordinates.
      g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
      // All fills are drawn first so that images, borders and text lie on top of every background.
      foreach (Box b in _boxes)
        if (!b.Fill.IsEmpty) using (Brush br = new SolidBrush(b.Fill)) g.FillRectangle(br, b.R);
      foreach (Box b in _boxes)
      {
        if (b.Image != null) g.DrawImage(b.Image, b.R);
        if (b.Bullet)
        {
          // A bullet box draws its label in its Border color and has no frame.
          using (Brush br = new SolidBrush(b.Border)) g.DrawString(b.Label, Font, br, b.R.X, b.R.Y);
          continue;
        }
        if (b.Border.IsEmpty) continue;
        using (Pen p = new Pen(b.Border, b.BorderWidth))
        {
          if (b.Line && (b.R.Width == 0 || b.R.Height == 0)) g.DrawLine(p, b.R.Left, b.R.Top, b.R.Right, b.R.Bottom);
          else if (b.Line) g.DrawRectangle(p, b.R.X, b.R.Y, b.R.Width, b.R.Height);
          else g.DrawRectangle(p, b.R.X, b.R.Y, b.R.Width, b.R.Height);
        }
        // The picked element gets a highlight frame 1 pixel outside its box.
        if (b.Node != null && b.Node == _selectedElement)
          using (Pen p = new Pen(SystemColors.Highlight, 2)) g.DrawRectangle(p, b.R.X - 1, b.R.Y - 1, b.R.Width + 2, b.R.Height + 2);
      }
      bool sel = HasSelection;
      TextPos s = SelStart, en = SelEnd;
      int si = sel ? IndexOf(s.Node) : -1, ei = sel ? IndexOf(en.Node) : -1;
      foreach (Frag f in _frags)
      {
        if (!f.Back.IsEmpty) using (Brush br = new SolidBrush(f.Back)) g.FillRectangle(br, f.X, f.Y, f.W, f.H);
        // the selected characters of the run: [c0, c1)
        int c0 = -1, c1 = -1;
        if (sel)
        {
          // Only runs whose text node lies between the selection's nodes take part; Raw maps each
          // drawn character to its offset in the node, e.g. a selection from offset 2 to 4 in one
          // node with Raw 0..6 gives c0 = 2 and c1 = 4.
          int fi = IndexOf(f.Node);
          if (fi >= si && fi <= ei)
          {
            int a = fi == si ? s.Offset : 0, z = fi == ei ? en.Offset : int.MaxValue;
            for (int c = 0; c < f.Text.Length; c++)
              if (f.Raw[c] >= a && f.Raw[c] < z) { if (c0 < 0) c0 = c; c1 = c + 1; }
          }
        }
        using (Brush br = new SolidBrush(f.Fore))
        {
          // A selected run is drawn in up to three pieces; CharX needs an entry at index
          // Text.Length, since c1 can reach it.
          if (c0 < 0) g.DrawString(f.Text, f.Font, br, f.X, f.Y, Typo);
          else
          {
            if (c0 > 0) g.DrawString(f.Text.Substring(0, c0), f.Font, br, f.X, f.Y, Typo);
            g.FillRectangle(SystemBrushes.Highlight, f.X + f.CharX[c0], f.Y, f.CharX[c1] - f.CharX[c0], f.H);
            g.DrawString(f.Text.Substring(c0, c1 - c0), f.Font, SystemBrushes.HighlightText, f.X + f.CharX[c0], f.Y, Typo);
            if (c1 < f.Text.Length) g.DrawString(f.Text.Substring(c1), f.Font, br, f.X + f.CharX[c1], f.Y, Typo);
          }
        }
      }
      // The caret shows only in design mode, with focus, in the blink's on phase, and with no
      // selection or picked element.
      if (_designMode && Focused && _caretOn && !sel && _selectedElement == null)
      {
        Stop st = StopFor(_caret);
        if (st != null) g.DrawLine(Pens.Black, st.X, st.Y + 1, st.X, st.Y + st.H - 1);
      }
    }

    private Color BodyBackColor()
    {
      HtmlNode body = Body;
      if (body != null)
      {
        Color c = ParseColor(body.GetAttributeValue("bgcolor", ""));
        if (c.IsEmpty) { string v; if (ParseStyle(body).TryGetValue("background-color", out v)) c = ParseColor(v); }
        if (!c.IsEmpty) return c;
      }
      return _compose.BackColor.IsEmpty ? Color.White : _compose.BackColor;
    }

    internal void ScrollToCaret()
    {
      Stop s = StopFor(_caret);
      if (s == null) return;
      // The scroll offset is negative, so top is the first visible page row; the view scrolls up
      // to the caret line, or down so its bottom shows with 4 pixels to spare.
      int top = -AutoScrollPosition.Y;
      if (s.Y < top) AutoScrollPosition = new Point(0, (int)s.Y);
      else if (s.Y + s.H > top + ClientSize.Height) AutoScrollPosition = new Point(0, (int)(s.Y + s.H - ClientSize.Height + 4));
    }

    #endregion

    #region Mouse and keyboard

    /// <summary>
    /// Turns control coordinates into page coordinates by removing the scroll offset.
    /// </summary>
    private PointF DocPoint(Point p) { return new PointF(p.X - AutoScrollPosition.X, p.Y - AutoScrollPosition.Y); }

    protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); _blink.Start(); Invalidate(); }
    protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); _blink.Stop(); Invalidate(); }

    protected override void OnMouseDown(MouseEventArgs e)
    {
      base.OnMouseDown(e);
      Focus();
      PointF pt = DocPoint(e.Location);
      // A right click without a selection moves the caret to the click so context menu commands
      // act there; an existing selection is kept.
      if (e.Button == MouseButtons.Right && !HasSelection && _selectedElement == null)
      {
        // the context menu acts where it was opened
        TextPos at = HitTest(pt);
        if (!at.IsEmpty) { _anchor = _caret = at; _selectedCells = null; OnSelectionMoved(); }
      }
      if (e.Button != MouseButtons.Left) return;
      // A click on an image picks the whole element, the caret also going to the hit place.
      HtmlNode img = HitImage(pt);
      if (img != null)
      {
        _anchor = _caret = HitTest(pt);
        _selectedElement = img;
        OnSelectionMoved();
        return;
      }
      TextPos p = HitTest(pt);
      if (p.IsEmpty) return;
      _caret = p;
      // Shift+click extends the selection from the old anchor.
      if ((ModifierKeys & Keys.Shift) == 0) _anchor = p;
      _selectedElement = null;
      _selectedCells = null;
      _dragging = true;
      _lastWasTyping = false;
      OnSelectionMoved();
    }

    protected override void OnMouseMove(MouseEventArgs e)
    {
      base.OnMouseMove(e);
      if (!_dragging) return;
      TextPos p = HitTest(DocPoint(e.Location));
      // Only a change of place raises SelectionChanged while dragging.
      if (p.IsEmpty || (p.Node == _caret.Node && p.Offset == _caret.Offset)) return;
      _caret = p;
      OnSelectionMoved();
    }

    protected override void OnMouseUp(MouseEventArgs e)
    {
      base.OnMouseUp(e);
      _dragging = false;
    }

    protected override void OnDoubleClick(EventArgs e)
    {
      // the word under the caret is selected
      if (!_caret.IsEmpty && _selectedElement == null)
      {
        string t = TextOf(_caret.Node);
        int a = _caret.Offset, z = _caret.Offset;
        while (a > 0 && char.IsLetterOrDigit(t[a - 1])) a--;
        while (z < t.Length && char.IsLetterOrDigit(t[z])) z++;
        Select(new TextPos(_caret.Node, a), new TextPos(_caret.Node, z));
      }
      base.OnDoubleClick(e);
    }

    /// <summary>
    /// In design mode every character reaches OnKeyPress instead of being taken for dialog
    /// navigation.
    /// </summary>
    protected override bool IsInputChar(char charCode) { return _designMode || base.IsInputChar(charCode); }

    protected override bool IsInputKey(Keys keyData)
    {
      // These keys reach OnKeyDown instead of moving focus between controls.
      switch (keyData & Keys.KeyCode)
      {
        case Keys.Left: case Keys.Right: case Keys.Up: case Keys.Down: case Keys.Home: case Keys.End:
        case Keys.Enter: case Keys.Tab: case Keys.PageUp: case Keys.PageDown: case Keys.Back: case Keys.Delete:
          return true;
      }
      return base.IsInputKey(keyData);
    }

    protected override void OnKeyDown(KeyEventArgs e)
    {
      base.OnKeyDown(e);
      if (e.Handled) return;
      bool shift = e.Shift;
      switch (e.KeyCode)
      {
        case Keys.Left: MoveCaret(StepStop(-1), shift); break;
        case Keys.Right: MoveCaret(StepStop(1), shift); break;
        case Keys.Up: MoveCaret(LineStop(-1), shift); break;
        case Keys.Down: MoveCaret(LineStop(1), shift); break;
        // A page is 20 lines; _caret is updated each step because LineStop reads it, and Shift
        // keeps the anchor.
        case Keys.PageUp: for (int i = 0; i < 20; i++) _caret = LineStop(-1); MoveCaret(_caret, shift); break;
        case Keys.PageDown: for (int i = 0; i < 20; i++) _caret = LineStop(1); MoveCaret(_caret, shift); break;
        case Keys.Home: MoveCaret(e.Control ? FirstPos() : LineEdge(false), shift); break;
        case Keys.End: MoveCaret(e.Control ? LastPos() : LineEdge(true), shift); break;
        case Keys.Tab:
          if (!_designMode) return;
          // Inside a table cell Tab moves to the next cell (Shift+Tab to the previous); elsewhere
          // it types four no-break spaces.
          if (GetCellElement(true) != null) MoveCaret(NextCell(shift ? -1 : 1), false);
          else TypeText("\u00a0\u00a0\u00a0\u00a0");
          break;
        case Keys.Delete: if (_designMode) DeleteForward(); break;
        case Keys.Back: if (_designMode) Backspace(); break;
        // Shift+Enter inserts a line break; Enter splits the block.
        case Keys.Enter: if (_designMode) { if (shift) InsertBreak(); else PressEnter(); } break;
        default:
          // Ctrl+A and Ctrl+C also work in preview; the other shortcuts need design mode.
          if (e.Control && !e.Alt)
          {
            switch (e.KeyCode)
            {
              case Keys.A: SelectAll(); break;
              case Keys.C: case Keys.Insert: Copy(); break;
              case Keys.X: if (_designMode) Cut(); break;
              case Keys.V: if (_designMode) Paste(); break;
              case Keys.Z: if (_designMode) Undo(); break;
              case Keys.Y: if (_designMode) Redo(); break;
              case Keys.B: if (_designMode) SetSelectionBold(); break;
              case Keys.I: if (_designMode) SetSelectionItalic(); break;
              case Keys.U: if (_designMode) SetSelectionUnderline(); break;
              // Unknown shortcuts return without setting Handled.
              default: return;
            }
          }
          else return;
          break;
      }
      e.Handled = true;
      // Stops a KeyPress for the same key, so a handled key does not also type a character.
      e.SuppressKeyPress = true;
    }

    protected override void OnKeyPress(KeyPressEventArgs e)
    {
      base.OnKeyPress(e);
      if (e.Handled || !_designMode) return;
      // Control characters are ignored here; Tab was handled in OnKeyDown.
      if (e.KeyChar < ' ' && e.KeyChar != '\t') return;
      if (_caret.IsEmpty) return;
      if (e.KeyChar == '\t') return;
      TypeText(e.KeyChar.ToString());
      ScrollToCaret();
      e.Handled = true;
    }

    private void MoveCaret(TextPos p, bool extend)
    {
      if (p.IsEmpty) return;
      _caret = p;
      if (!extend) _anchor = p;
      _selectedElement = null;
      _selectedCells = null;
      // Any caret move ends the run of typing that shares one undo entry.
      _lastWasTyping = false;
      ScrollToCaret();
      OnSelectionMoved();
    }

    private TextPos StepStop(int dir)
    {
      EnsureLayout();
      Stop cur = StopFor(_caret);
      if (cur == null) return _caret;
      // With no selection, or with Shift held, the caret steps to the nearest stop at another
      // position, skipping stops at the same point (end of one node, start of the next); otherwise
      // an arrow collapses the selection to its start or end.
      if (!HasSelection || (ModifierKeys & Keys.Shift) != 0)
      {
        int i = _stops.IndexOf(cur);
        // When the caret's offset lies past its stop's offset, Left first goes back to that stop.
        if (cur.Offset < _caret.Offset && dir < 0) return new TextPos(cur.Node, cur.Offset);
        for (int k = i + dir; k >= 0 && k < _stops.Count; k += dir)
        {
          Stop s = _stops[k];
          if (Math.Abs(s.X - cur.X) > 0.5f || Math.Abs(s.Y - cur.Y) > 0.5f) return new TextPos(s.Node, s.Offset);
        }
        return _caret;
      }
      return dir < 0 ? SelStart : SelEnd;
    }

    /// <summary>The start of the next (dir 1) or previous (-1) cell of the table, the caret itself at its ends.</summary>
    private TextPos NextCell(int dir)
    {
      HtmlNode cell = GetCellElement(true);
      List<HtmlNode> l = Texts;
      // Walks text nodes from the caret to the first one in a different cell, stopping at a node
      // outside the caret's nearest table; at the table's ends the caret stays.
      for (int i = IndexOf(_caret.Node) + dir; i >= 0 && i < l.Count; i += dir)
      {
        HtmlNode c = CellOf(l[i]);
        if (c == null || Ancestor(c, "table") != Ancestor(cell, "table")) break;
        if (c != cell)
        {
          HtmlNode first = l.First(t => CellOf(t) == c);
          return new TextPos(first, 0);
        }
      }
      return _caret;
    }

    private TextPos LineStop(int dir)
    {
      EnsureLayout();
      Stop cur = StopFor(_caret);
      if (cur == null) return _caret;
      // The target is the nearest line above (bottom at or above the current top) or below, with
      // 0.5-pixel tolerance; with none the caret stays.
      float targetY = float.NaN;
      foreach (Stop s in _stops)
      {
        if (dir < 0 && s.Y + s.H <= cur.Y + 0.5f && (float.IsNaN(targetY) || s.Y > targetY)) targetY = s.Y;
        if (dir > 0 && s.Y >= cur.Y + cur.H - 0.5f && (float.IsNaN(targetY) || s.Y < targetY)) targetY = s.Y;
      }
      if (float.IsNaN(targetY)) return _caret;
      Stop best = null;
      foreach (Stop s in _stops)
        if (Math.Abs(s.Y - targetY) < 0.5f && (best == null || Math.Abs(s.X - cur.X) < Math.Abs(best.X - cur.X))) best = s;
      return new TextPos(best.Node, best.Offset);
    }

    private TextPos LineEdge(bool end)
    {
      EnsureLayout();
      Stop cur = StopFor(_caret);
      if (cur == null) return _caret;
      HtmlNode cell = CellOf(cur.Node);
      Stop best = cur;
      foreach (Stop s in _stops)
        if (Math.Abs(s.Y - cur.Y) < 0.5f && CellOf(s.Node) == cell && (end ? s.X > best.X : s.X < best.X)) best = s;
      return new TextPos(best.Node, best.Offset);
    }

    #endregion
  }
}
