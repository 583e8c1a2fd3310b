/*
 * Formatting and insertion commands edit the HtmlAgilityPack tree behind the editor directly.
 * Inline commands first split text nodes at the selection bounds, so the selection is made of
 * whole text nodes. They then wrap those nodes in elements or unwrap them, merging equal
 * neighbours. Block commands gather the blocks that hold the selected text, turning loose inline
 * runs in body, cells and similar containers into paragraphs first, then rename those blocks or
 * rewrite their style. Most edits run inside ChangeKeepingSelection or a BeginChange/EndChange
 * pair. Query members read ComputedStyle or the caret's block, so a toolbar can show a state and
 * write it back without changing the page.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using HtmlAgilityPack;
using HtmlDocument = HtmlAgilityPack.HtmlDocument;

namespace quavitra
{
  /// <summary>Format and Insert commands, done on the selection's text nodes and blocks.</summary>
  public partial class HtmlEditorControl
  {
    /// <summary>
    /// A toggle treats any name in its set as already applying the format, but it creates only the
    /// tag passed to ToggleInline. For example, an existing b counts as bold, while making text
    /// bold adds strong.
    /// </summary>
    private static readonly string[] BoldTags = { "b", "strong" };
    private static readonly string[] ItalicTags = { "i", "em" };
    private static readonly string[] UnderlineTags = { "u", "ins" };
    private static readonly string[] StrikeTags = { "s", "strike", "del" };
    private static readonly string[] SubTags = { "sub" };
    private static readonly string[] SupTags = { "sup" };
    /// <summary>
    /// The elements ClearSelectionFormatting dissolves around selected text. This includes font,
    /// span, big and small, which no toggle creates, but not a, so links survive.
    /// </summary>
    private static readonly string[] InlineFormatTags = { "b", "strong", "i", "em", "u", "ins", "s", "strike", "del", "sub", "sup", "font", "span", "big", "small" };

    /// <summary>
    /// FormatNames and FormatTags are parallel arrays: the name at index i pairs with the tag at
    /// the same index, so "Heading 2" maps to h2 and "Normal" to p. BlockFormat and the FormatBlock
    /// setter rely on this, so an entry must be added to both at the same position.
    /// </summary>
    private static readonly string[] FormatNames = { "Normal", "Heading 1", "Heading 2", "Heading 3", "Heading 4", "Heading 5", "Heading 6", "Formatted", "Address" };
    private static readonly string[] FormatTags = { "p", "h1", "h2", "h3", "h4", "h5", "h6", "pre", "address" };

    #region Selection helpers

    /// <summary>The word at the caret as a range; empty positions when the caret is not in a word.</summary>
    private bool WordAtCaret(out TextPos s, out TextPos e)
    {
      // Both ends start at the caret, so on a false return the outputs still equal the caret.
      s = e = _caret;
      if (_caret.IsEmpty) return false;
      string t = TextOf(_caret.Node);
      // a moves left and z moves right over letters and digits. In "foo bar" with the caret at 5,
      // a stops at 4 and z at 7, giving "bar". With the caret at 3, the range is 0..3, "foo".
      int a = _caret.Offset, z = _caret.Offset;
      while (a > 0 && char.IsLetterOrDigit(t[a - 1])) a--;
      while (z < t.Length && char.IsLetterOrDigit(t[z])) z++;
      // a == z means neither neighbour of the caret is a letter or digit, for example when the
      // caret sits between two spaces.
      if (a == z) return false;
      s = new TextPos(_caret.Node, a); e = new TextPos(_caret.Node, z);
      return true;
    }

    /// <summary>
    /// Splits the text nodes at the selection bounds and returns the whole text nodes that now
    /// make up the selection. An empty selection stands for the word at the caret.
    /// </summary>
    internal List<HtmlNode> SplitSelection()
    {
      TextPos s, e;
      // With no selection the word at the caret is used, so Bold on a bare caret inside "hello"
      // formats the whole word. With no word there, the list is empty and callers do nothing.
      if (HasSelection) { s = SelStart; e = SelEnd; }
      else if (!WordAtCaret(out s, out e)) return new List<HtmlNode>();
      // The end is split first because the tail goes to a new node, leaving the start node and
      // offset valid. A bound at offset 0 or at the text's length already lies on a node edge, so
      // no split is made there.
      if (e.Offset > 0 && e.Offset < TextOf(e.Node).Length) SplitText(e.Node, e.Offset);
      if (s.Offset > 0 && s.Offset < TextOf(s.Node).Length)
      {
        // SplitText gives the node holding the text after the cut. When start and end share one
        // node, the end offset shifts by the cut. For "abcdef" selected 2..4, the end split leaves
        // "abcd", the start split makes "ab" + "cd", and the end becomes ("cd", 2).
        HtmlNode n2 = SplitText(s.Node, s.Offset);
        if (e.Node == s.Node) e = new TextPos(n2, e.Offset - s.Offset);
        s = new TextPos(n2, 0);
      }
      List<HtmlNode> r = new List<HtmlNode>();
      // Edge nodes holding no selected character are skipped: empty nodes, a start node whose
      // offset is at its end, and an end node at offset 0 that is not also the start.
      foreach (HtmlNode t in TextsBetween(s, e))
      {
        int len = TextOf(t).Length;
        if (len == 0) continue;
        if (t == s.Node && s.Offset >= len) continue;
        if (t == e.Node && e.Offset == 0 && t != s.Node) continue;
        r.Add(t);
      }
      return r;
    }

    /// <summary>
    /// Only inline elements between the node and its block are searched. The nearest one whose name
    /// is listed is returned, or null if there is none.
    /// </summary>
    private static HtmlNode InlineAncestor(HtmlNode n, string[] names)
    {
      for (HtmlNode p = n.ParentNode; p != null && !IsBlock(p); p = p.ParentNode)
        if (names.Contains(p.Name)) return p;
      return null;
    }

    /// <summary>The style the text at a node is drawn with.</summary>
    internal RunStyle ComputedStyle(HtmlNode n)
    {
      // Starts from the control's default font, then applies each element's style from the
      // outermost ancestor down to the node, so inner elements override outer ones. For a text
      // node the chain starts at its parent.
      RunStyle s = new RunStyle();
      Font df = _compose.DefaultFont;
      if (df != null) { s.Family = df.Name; s.Size = df.SizeInPoints; }
      if (n == null) return s;
      List<HtmlNode> chain = new List<HtmlNode>();
      for (HtmlNode p = n.NodeType == HtmlNodeType.Element ? n : n.ParentNode; p != null && p.NodeType == HtmlNodeType.Element; p = p.ParentNode)
      {
        // Inserting at index 0 keeps the chain ordered outermost first. The walk stops at body or
        // at the first non-element.
        chain.Insert(0, p);
        if (p.Name == "body") break;
      }
      // The innermost non-empty background wins. An inner element whose style yields an empty
      // background does not clear a colour set further out.
      Color back = Color.Empty;
      foreach (HtmlNode p in chain)
      {
        s = StyleFor(p, s);
        if (!s.Back.IsEmpty) back = s.Back;
      }
      s.Back = back;
      return s;
    }

    /// <summary>Wraps each node in an element, then joins neighbours of the same kind.</summary>
    private void WrapNodes(IEnumerable<HtmlNode> nodes, Func<HtmlNode> make)
    {
      // The nodes are copied to a list because each pass moves a node into a new wrapper. make is
      // called once per node, so each node gets its own element. JoinWithPrevious then merges it
      // into an identical element just before it, so three adjacent wrapped nodes end up in one
      // element.
      foreach (HtmlNode t in nodes.ToList())
      {
        HtmlNode w = make();
        t.ParentNode.InsertBefore(w, t);
        t.Remove();
        w.AppendChild(t);
        JoinWithPrevious(w);
      }
      DomChanged();
    }

    /// <summary>
    /// Equal means same name and same attribute set: equal counts, and each attribute of a has the
    /// same value on b, in any order. Null on either side gives false.
    /// </summary>
    private static bool SameElement(HtmlNode a, HtmlNode b)
    {
      if (a == null || b == null || a.NodeType != HtmlNodeType.Element || a.Name != b.Name) return false;
      if (a.Attributes.Count != b.Attributes.Count) return false;
      foreach (HtmlAttribute at in a.Attributes)
        if (b.GetAttributeValue(at.Name, null) != at.Value) return false;
      return true;
    }

    /// <summary>
    /// Only the previous sibling is checked. When it matches, w's children move to its end and w is
    /// removed.
    /// </summary>
    private static void JoinWithPrevious(HtmlNode w)
    {
      HtmlNode prev = w.PreviousSibling;
      if (SameElement(prev, w))
      {
        foreach (HtmlNode c in w.ChildNodes.ToList()) { c.Remove(); prev.AppendChild(c); }
        w.Remove();
      }
    }

    /// <summary>
    /// Takes the nodes out of every inline ancestor named: the ancestor is dissolved and the text
    /// of it that was not selected is wrapped again in a copy, so it keeps its format.
    /// </summary>
    private void UnwrapNodes(List<HtmlNode> nodes, string[] names)
    {
      // sel tells selected text apart from the rest inside each ancestor. The inner loop repeats
      // until no listed ancestor is left, so a b nested in strong is dissolved as well.
      HashSet<HtmlNode> sel = new HashSet<HtmlNode>(nodes);
      foreach (HtmlNode t in nodes)
      {
        HtmlNode anc;
        while ((anc = InlineAncestor(t, names)) != null)
        {
          // Unselected text nodes and images inside the ancestor are gathered before it is
          // dissolved. Images are always kept, since the selection holds only text nodes. For
          // strong around "ab","cd","ef" with "cd" selected, the strong goes away, "ab" and "ef"
          // each get a fresh strong copy, and "cd" is left bare.
          List<HtmlNode> others = anc.Descendants().Where(d => (IsText(d) && !sel.Contains(d)) || (d.Name == "img")).ToList();
          // A shallow copy keeps the ancestor's name and attributes without its children; each
          // gathered node gets its own copy of it.
          HtmlNode proto = anc.CloneNode(false);
          HtmlNode parent = anc.ParentNode;
          // Children are moved in order before the ancestor, which keeps document order, and the
          // ancestor is removed afterwards.
          foreach (HtmlNode c in anc.ChildNodes.ToList()) { c.Remove(); parent.InsertBefore(c, anc); }
          anc.Remove();
          foreach (HtmlNode o in others)
          {
            // Empty text nodes are not re-wrapped, so no empty format elements are created.
            if (IsText(o) && TextOf(o).Length == 0) continue;
            HtmlNode w = proto.CloneNode(false);
            o.ParentNode.InsertBefore(w, o);
            o.Remove();
            w.AppendChild(o);
            JoinWithPrevious(w);
          }
        }
      }
      DomChanged();
    }

    private void ToggleInline(string[] names, string create, string[] exclusive)
    {
      // The command returns when design mode is off once the control's handle exists.
      if (!_designMode && IsHandleCreated) return;
      ChangeKeepingSelection(() =>
      {
        List<HtmlNode> nodes = SplitSelection();
        if (nodes.Count == 0) return;
        // If every selected node already has the format, it is removed. Otherwise it is added only
        // where it is missing, so a partly bold selection becomes all bold.
        bool all = nodes.All(n => InlineAncestor(n, names) != null);
        if (all) UnwrapNodes(nodes, names);
        else
        {
          // When adding, the exclusive names are removed first, so making text subscript takes it
          // out of any sup.
          if (exclusive != null) UnwrapNodes(nodes, exclusive);
          WrapNodes(nodes.Where(n => InlineAncestor(n, names) == null), () => _doc.CreateElement(create));
        }
      });
    }

    /// <summary>
    /// Uses the same edge rules as SplitSelection but splits nothing, so asking for a state never
    /// changes the tree. Whole nodes are tested even when the selection covers only part of one.
    /// </summary>
    private bool AllSelectedHave(Func<RunStyle, bool> test)
    {
      List<HtmlNode> nodes = new List<HtmlNode>();
      if (HasSelection)
      {
        TextPos s = SelStart, e = SelEnd;
        foreach (HtmlNode t in TextsBetween(s, e))
          if (TextOf(t).Length > 0 && !(t == s.Node && s.Offset >= TextOf(t).Length) && !(t == e.Node && e.Offset == 0 && t != s.Node)) nodes.Add(t);
      }
      // With no selection, or one covering no character, the caret's node decides. With no caret
      // the result is false.
      if (nodes.Count == 0 && !_caret.IsEmpty) nodes.Add(_caret.Node);
      return nodes.Count > 0 && nodes.All(n => test(ComputedStyle(n)));
    }

    /// <summary>Sets a CSS property on the selected text through a span of its own.</summary>
    private void SetInlineStyle(string prop, Func<HtmlNode, string> value)
    {
      // Unlike the toggles, this needs a real selection, because the HasSelection check runs
      // before SplitSelection could fall back to the word at the caret.
      if (!HasSelection) return;
      ChangeKeepingSelection(() =>
      {
        foreach (HtmlNode t in SplitSelection())
        {
          // value is read per node before any wrapping, so it can use the node's current computed
          // style; FormatFontChange relies on this.
          string v = value(t);
          HtmlNode span = t.ParentNode;
          // A parent span holding only this node is reused; otherwise a new span wraps just this
          // node, so other text keeps its style.
          if (!(span.Name == "span" && span.ChildNodes.Count == 1))
          {
            span = _doc.CreateElement("span");
            t.ParentNode.InsertBefore(span, t);
            t.Remove();
            span.AppendChild(t);
          }
          Dictionary<string, string> st = ParseStyle(span);
          // A null value removes the property. A span left with no attributes at all is dissolved
          // back into its parent; otherwise it merges into an identical previous span.
          if (v == null) st.Remove(prop); else st[prop] = v;
          WriteStyle(span, st);
          if (span.Attributes.Count == 0)
          {
            foreach (HtmlNode c in span.ChildNodes.ToList()) { c.Remove(); span.ParentNode.InsertBefore(c, span); }
            span.Remove();
          }
          else JoinWithPrevious(span);
        }
      });
    }

    /// <summary>The blocks the selection touches; an inline run directly in body or a cell is made a paragraph first.</summary>
    internal List<HtmlNode> SelectedBlocks(bool makeParagraphs, Func<HtmlNode, bool> which = null)
    {
      // Without a selection the caret's node is used. which filters the text nodes before their
      // blocks are looked up; ToggleList uses it to skip text already in a list.
      List<HtmlNode> texts = HasSelection ? TextsBetween(SelStart, SelEnd) : new List<HtmlNode>();
      if (texts.Count == 0 && !_caret.IsEmpty) texts.Add(_caret.Node);
      if (which != null) texts = texts.Where(which).ToList();
      List<HtmlNode> blocks = new List<HtmlNode>();
      foreach (HtmlNode t in texts)
      {
        if (t.ParentNode == null) continue;
        HtmlNode b = BlockOf(t);
        if (b == null) continue;
        // A container may hold loose text beside blocks. Wrapping the caret's loose run in a
        // paragraph keeps a command meant for one line from restyling a whole body or cell.
        if (makeParagraphs && IsContainerBlock(b))
          b = MakeParagraph(t, b);
        if (!blocks.Contains(b)) blocks.Add(b);
      }
      // a block holding another selected one is left out, so no block is moved into itself
      return blocks.Where(b => !blocks.Any(o => o != b && IsAncestor(b, o))).ToList();
    }

    /// <summary>
    /// A div counts as a container only when it has block children; a div holding only inline
    /// content is an ordinary block that FormatBlock can rename.
    /// </summary>
    private static bool IsContainerBlock(HtmlNode b)
    {
      return b.Name == "body" || b.Name == "td" || b.Name == "th" || b.Name == "caption" || b.Name == "blockquote"
        || b.Name == "li" || b.Name == "dd" || (b.Name == "div" && b.ChildNodes.Any(IsBlock));
    }

    /// <summary>
    /// ChildOn gives the child of block that holds t. The run then grows both ways over siblings
    /// until a block sibling is reached. In body "one &lt;b&gt;two&lt;/b&gt;
    /// three&lt;p&gt;…&lt;/p&gt;" with the caret in "two", the first three nodes go into a new p.
    /// </summary>
    private HtmlNode MakeParagraph(HtmlNode t, HtmlNode block)
    {
      HtmlNode top = ChildOn(block, t);
      HtmlNode first = top, last = top;
      while (first.PreviousSibling != null && !IsBlock(first.PreviousSibling)) first = first.PreviousSibling;
      while (last.NextSibling != null && !IsBlock(last.NextSibling)) last = last.NextSibling;
      HtmlNode para = _doc.CreateElement("p");
      block.InsertBefore(para, first);
      List<HtmlNode> run = new List<HtmlNode>();
      // The run is listed before anything moves, because moving a node changes its NextSibling.
      for (HtmlNode x = first; x != null; x = x.NextSibling) { run.Add(x); if (x == last) break; }
      foreach (HtmlNode x in run) { x.Remove(); para.AppendChild(x); }
      DomChanged();
      return para;
    }

    private HtmlNode CaretBlock()
    {
      if (_caret.IsEmpty || _caret.Node.ParentNode == null) return null;
      return BlockOf(_caret.Node);
    }

    #endregion

    #region Format

    /// <summary>
    /// A copy is returned, so callers cannot change the names used for lookup.
    /// </summary>
    public string[] GetFormats() { return (string[])FormatNames.Clone(); }

    /// <summary>The block style of the selection by the names GetFormats gives ("" for none of them, or for a selection over several).</summary>
    public string FormatBlock
    {
      get
      {
        // The caret block's format is the answer, unless a selection touches a block with another
        // format, in which case it is "".
        string f = BlockFormat(CaretBlock());
        return HasSelection && SelectedBlocks(false).Any(b => BlockFormat(b) != f) ? string.Empty : f;
      }
      set
      {
        // Unknown names or no caret do nothing.
        int i = Array.IndexOf(FormatNames, value ?? "");
        if (i < 0 || _caret.IsEmpty) return;
        string tag = FormatTags[i];
        // An unchanged format does nothing, so a toolbar writing back the shown value adds no
        // change.
        if (FormatBlock == value) return;
        ChangeKeepingSelection(() =>
        {
          foreach (HtmlNode b in SelectedBlocks(true))
          {
            // Only blocks already tagged with a format, or divs, are renamed. Text loose in an li
            // or a cell was first wrapped in a p by SelectedBlocks, and that p is renamed instead.
            if (Array.IndexOf(FormatTags, b.Name) >= 0 || b.Name == "div") b.Name = tag;
          }
        });
      }
    }

    /// <summary>
    /// Walks up from b to the nearest format tag, stopping at body or a cell. A p inside a
    /// blockquote gives "Normal". A bare blockquote gives "", and so does null. Body, div and cells
    /// without a format ancestor count as "Normal".
    /// </summary>
    private static string BlockFormat(HtmlNode b)
    {
      for (HtmlNode p = b; p != null; p = p.ParentNode)
      {
        int i = Array.IndexOf(FormatTags, p.Name);
        if (i >= 0) return FormatNames[i];
        if (p.Name == "body" || p.Name == "td" || p.Name == "th") break;
      }
      return b != null && (b.Name == "body" || b.Name == "div" || b.Name == "td" || b.Name == "th") ? FormatNames[0] : string.Empty;
    }

    public Font SelectionFont
    {
      get
      {
        // A family or size that the Font constructor rejects with ArgumentException makes the
        // result null.
        if (_caret.IsEmpty) return null;
        RunStyle s = ComputedStyle(_caret.Node);
        try { return new Font(s.Family, s.Size, s.FontStyle); } catch (ArgumentException) { return null; }
      }
      set
      {
        // only what differs from the selection's font is set: the toolbar shows the font by
        // setting its combos, which set it back here, and that must change nothing
        Font cur = SelectionFont;
        if (value == null || !HasSelection || cur == null) return;
        // Face names are compared ignoring case. Size differences up to 0.05 points are treated as
        // equal, absorbing float rounding.
        bool face = !string.Equals(cur.Name, value.Name, StringComparison.OrdinalIgnoreCase);
        bool size = Math.Abs(cur.SizeInPoints - value.SizeInPoints) > 0.05f;
        // The group makes face and size, set together, undo as one step.
        BeginChangeGroup();
        if (face) SetInlineStyle("font-family", t => value.Name);
        // The size is written with invariant culture, so 10.5 becomes "10.5pt" and 11 becomes
        // "11pt" whatever the user's locale.
        if (size) SetInlineStyle("font-size", t => value.SizeInPoints.ToString("0.#", CultureInfo.InvariantCulture) + "pt");
        EndChangeGroup();
      }
    }

    /// <summary>
    /// Holds the undo stack size at BeginChangeGroup. EndChangeGroup removes every entry after the
    /// first one added since then, leaving one entry for the whole group.
    /// </summary>
    private int _groupUndoCount;
    /// <summary>Several changes that Undo takes back as one.</summary>
    private void BeginChangeGroup() { _groupUndoCount = _undo.Count; }
    private void EndChangeGroup()
    {
      while (_undo.Count > _groupUndoCount + 1) _undo.RemoveAt(_undo.Count - 1);
    }

    /// <summary>
    /// Subscript and superscript exclude each other; the other toggles can combine freely.
    /// </summary>
    public void SetSelectionBold() { ToggleInline(BoldTags, "strong", null); }
    public void SetSelectionItalic() { ToggleInline(ItalicTags, "em", null); }
    public void SetSelectionUnderline() { ToggleInline(UnderlineTags, "u", null); }
    public void SetSelectionStrike() { ToggleInline(StrikeTags, "strike", null); }
    public void SetSelectionSubscript() { ToggleInline(SubTags, "sub", SupTags); }
    public void SetSelectionSuperscript() { ToggleInline(SupTags, "sup", SubTags); }

    /// <summary>
    /// Each query is true only when every touched text node's computed style has the flag.
    /// </summary>
    public bool SelectionFontIsBold() { return AllSelectedHave(s => s.Bold); }
    public bool SelectionFontIsItalic() { return AllSelectedHave(s => s.Italic); }
    public bool SelectionFontIsUnderline() { return AllSelectedHave(s => s.Underline); }
    public bool SelectionFontIsStrikeout() { return AllSelectedHave(s => s.Strike); }
    public bool SelectionFontIsSubscript() { return AllSelectedHave(s => s.Sub); }
    public bool SelectionFontIsSuperscript() { return AllSelectedHave(s => s.Sup); }

    /// <summary>
    /// Font size steps in points; FormatFontChange moves between them.
    /// </summary>
    private static readonly float[] SizeSteps = { 8f, 10f, 12f, 14f, 18f, 24f, 36f };

    /// <summary>Grows (delta &gt; 0) or shrinks the selected text by steps of the HTML font sizes.</summary>
    public void FormatFontChange(int delta)
    {
      // Nothing happens without a selection, since SetInlineStyle returns early in that case.
      if (_caret.IsEmpty) return;
      SetInlineStyle("font-size", t =>
      {
        float cur = ComputedStyle(t).Size;
        int i = 0;
        while (i < SizeSteps.Length - 1 && SizeSteps[i] < cur - 0.1f) i++;
        i = Math.Max(0, Math.Min(SizeSteps.Length - 1, i + Math.Sign(delta)));
        return SizeSteps[i].ToString("0.#", CultureInfo.InvariantCulture) + "pt";
      });
    }

    public Color SelectionForeColor
    {
      // The getters read the caret's node only, not the whole selection.
      get { return _caret.IsEmpty ? Color.Empty : ComputedStyle(_caret.Node).Fore; }
      set
      {
        // Color.Empty is ignored, so these setters only ever write a colour.
        if (value.IsEmpty || _caret.IsEmpty) return;
        SetInlineStyle("color", t => ColorToHtml(value));
      }
    }

    public Color SelectionBackColor
    {
      get { return _caret.IsEmpty ? Color.Empty : ComputedStyle(_caret.Node).Back; }
      set
      {
        if (value.IsEmpty || _caret.IsEmpty) return;
        SetInlineStyle("background-color", t => ColorToHtml(value));
      }
    }

    /// <summary>Background colour of the selected paragraphs.</summary>
    public void SetSelectionShading(Color color)
    {
      // Works on the caret's block even without a selection. An empty colour removes the block's
      // background.
      if (_caret.IsEmpty) return;
      ChangeKeepingSelection(() =>
      {
        foreach (HtmlNode b in SelectedBlocks(true))
        {
          Dictionary<string, string> st = ParseStyle(b);
          if (color.IsEmpty) st.Remove("background-color"); else st["background-color"] = ColorToHtml(color);
          WriteStyle(b, st);
        }
      });
    }

    /// <summary>
    /// The element holding the nearest li around block; null outside a list.
    /// </summary>
    private HtmlNode ListOf(HtmlNode block)
    {
      HtmlNode li = Ancestor(block, "li");
      return li == null ? null : li.ParentNode;
    }

    public bool SelectionBullets
    {
      get { HtmlNode l = _caret.IsEmpty ? null : ListOf(_caret.Node); return l != null && l.Name == "ul"; }
      // The setters toggle only when the requested state differs, so a write-back of the shown
      // state changes nothing.
      set { if (value != SelectionBullets) ToggleList("ul"); }
    }

    public bool SelectionNumbering
    {
      get { HtmlNode l = _caret.IsEmpty ? null : ListOf(_caret.Node); return l != null && l.Name == "ol"; }
      set { if (value != SelectionNumbering) ToggleList("ol"); }
    }

    /// <summary>Makes the selected paragraphs list items of a list, or takes them out of it.</summary>
    private void ToggleList(string listTag)
    {
      if (_caret.IsEmpty) return;
      ChangeKeepingSelection(() =>
      {
        List<HtmlNode> texts = HasSelection ? TextsBetween(SelStart, SelEnd) : new List<HtmlNode> { _caret.Node };
        List<HtmlNode> items = texts.Select(t => Ancestor(t, "li")).Where(l => l != null).Distinct().ToList();
        // This holds only when every selected text lies inside some li, because text outside a
        // list adds a null to the second count.
        if (items.Count > 0 && items.Count == texts.Select(t => Ancestor(t, "li")).Distinct().Count())
        {
          HtmlNode list = items[0].ParentNode;
          // When all items share one list of the other kind, the whole list switches, between ul
          // and ol, including unselected items. Otherwise each item is lifted out.
          if (list.Name != listTag && items.All(i => i.ParentNode == list)) { list.Name = listTag; return; }
          // out of the list: each selected item becomes a paragraph, the list is split around them
          foreach (HtmlNode li in items) LiftOutOfList(li);
          return;
        }
        // text already in a list stays where it is; the other paragraphs become a list
        List<HtmlNode> blocks = SelectedBlocks(true, t => Ancestor(t, "li") == null);
        if (blocks.Count == 0) return;
        HtmlNode newList = _doc.CreateElement(listTag);
        blocks[0].ParentNode.InsertBefore(newList, blocks[0]);
        foreach (HtmlNode b in blocks)
        {
          b.Remove();
          // A p or div becomes the li itself; other blocks such as headings are wrapped in a new
          // li.
          if (b.Name == "p" || b.Name == "div") { b.Name = "li"; newList.AppendChild(b); }
          else { HtmlNode li = _doc.CreateElement("li"); li.AppendChild(b); newList.AppendChild(li); }
        }
      });
    }

    /// <summary>A list item becomes a paragraph after its list; the items after it go into a second list.</summary>
    internal void LiftOutOfList(HtmlNode li)
    {
      // The items after li move into a shallow copy of the list. li becomes a p right after the
      // list, followed by the copy if it got any li. A list left without li is removed. For
      // ul(A,B,C), lifting B gives ul(A), p(B), ul(C); lifting A gives p(A), ul(B,C).
      HtmlNode l = li.ParentNode;
      if (l == null || l.ParentNode == null) return;
      HtmlNode after = l.CloneNode(false);
      // The next sibling is saved before the move, because Remove unlinks x.
      for (HtmlNode x = li.NextSibling; x != null; ) { HtmlNode nx = x.NextSibling; x.Remove(); after.AppendChild(x); x = nx; }
      li.Remove();
      li.Name = "p";
      l.ParentNode.InsertAfter(li, l);
      if (after.ChildNodes.Any(c => c.Name == "li")) l.ParentNode.InsertAfter(after, li);
      if (!l.ChildNodes.Any(c => c.Name == "li")) l.Remove();
      DomChanged();
    }

    private void ChangeIndent(int px)
    {
      if (_caret.IsEmpty) return;
      ChangeKeepingSelection(() =>
      {
        foreach (HtmlNode b in SelectedBlocks(true))
        {
          // For an li the margin goes on its list, so the list moves as a whole.
          HtmlNode target = b.Name == "li" ? b.ParentNode : b;
          Dictionary<string, string> st = ParseStyle(target);
          string v;
          float cur = 0;
          // Only a px suffix is stripped. A value like "2em" fails to parse, and TryParse then
          // leaves cur at 0.
          if (st.TryGetValue("margin-left", out v)) float.TryParse(v.Replace("px", "").Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out cur);
          // The margin never goes below 0, and 0 removes the property. From none, Indent gives
          // 40px; from 20px, Outdent gives 0 and the property is removed.
          cur = Math.Max(0, cur + px);
          if (cur == 0) st.Remove("margin-left"); else st["margin-left"] = cur.ToString(CultureInfo.InvariantCulture) + "px";
          WriteStyle(target, st);
        }
      });
    }

    public void Indent() { ChangeIndent(40); }
    public void Outdent() { ChangeIndent(-40); }

    /// <summary>0 left, 1 right, 2 centre, as the Editor's toolbar reads it.</summary>
    public int SelectionAlignment
    {
      // Walks up from the caret's block, so an align on an outer block applies to the paragraphs
      // inside it. An explicit left, body or a cell ends the search, and the default is Left.
      get
      {
        HtmlNode b = CaretBlock();
        for (HtmlNode p = b; p != null; p = p.ParentNode)
        {
          string a = IsBlock(p) ? AlignOf(p) : "";
          if (a == "right") return HTMLayAlignment.Right;
          if (a == "center") return HTMLayAlignment.Center;
          if (a == "left" || p.Name == "body" || p.Name == "td" || p.Name == "th") break;
        }
        return HTMLayAlignment.Left;
      }
      set
      {
        // With a selection the change always runs, because the blocks may differ from the caret's
        // block.
        if (_caret.IsEmpty || (value == SelectionAlignment && !HasSelection)) return;
        string a = value == HTMLayAlignment.Right ? "right" : value == HTMLayAlignment.Center ? "center" : null;
        ChangeKeepingSelection(() =>
        {
          foreach (HtmlNode b in SelectedBlocks(true))
          {
            Dictionary<string, string> st = ParseStyle(b);
            // Any text-align in the style is dropped, so only the align attribute states the
            // alignment. Left removes the attribute rather than writing "left".
            if (st.Remove("text-align")) WriteStyle(b, st);
            if (a == null) b.Attributes.Remove("align"); else b.SetAttributeValue("align", a);
          }
        });
      }
    }

    private static readonly string[] Sides = { "border-top", "border-bottom", "border-left", "border-right" };
    private const string BorderValue = "1px solid #000000";

    /// <summary>
    /// Reads the caret's block only. A border shorthand counts for every side unless its value
    /// starts with "none".
    /// </summary>
    private bool HasBorder(int side)
    {
      HtmlNode b = CaretBlock();
      if (b == null) return false;
      Dictionary<string, string> st = ParseStyle(b);
      string v;
      if (st.TryGetValue("border", out v) && !v.StartsWith("none")) return true;
      return st.TryGetValue(Sides[side], out v) && !v.StartsWith("none");
    }

    /// <summary>Sets (or, with -1 and off, removes every) border side of the selected paragraphs.</summary>
    private void SetBorder(int side, bool on)
    {
      if (_caret.IsEmpty) return;
      ChangeKeepingSelection(() =>
      {
        foreach (HtmlNode b in SelectedBlocks(true))
        {
          Dictionary<string, string> st = ParseStyle(b);
          string all;
          // A shorthand is first spread onto the four sides, so one side can change alone; a
          // "none" shorthand is simply dropped. Turning off the bottom of "1px solid #000000"
          // leaves top, left and right.
          if (st.TryGetValue("border", out all))
          {
            st.Remove("border");
            if (!all.StartsWith("none")) foreach (string s in Sides) st[s] = all;
          }
          if (side < 0) { foreach (string s in Sides) { if (on) st[s] = BorderValue; else st.Remove(s); } }
          else if (on) st[Sides[side]] = BorderValue;
          else st.Remove(Sides[side]);
          // Four present, equal sides fold back into one border shorthand.
          if (Sides.All(s => st.ContainsKey(s)) && Sides.Select(s => st[s]).Distinct().Count() == 1)
          {
            string v = st[Sides[0]];
            foreach (string s in Sides) st.Remove(s);
            st["border"] = v;
          }
          WriteStyle(b, st);
        }
      });
    }

    /// <summary>
    /// Each setter acts only when the caret block's state differs.
    /// </summary>
    public bool SelectionBorderTop { get { return HasBorder(0); } set { if (value != HasBorder(0)) SetBorder(0, value); } }
    public bool SelectionBorderBottom { get { return HasBorder(1); } set { if (value != HasBorder(1)) SetBorder(1, value); } }
    public bool SelectionBorderLeft { get { return HasBorder(2); } set { if (value != HasBorder(2)) SetBorder(2, value); } }
    public bool SelectionBorderRight { get { return HasBorder(3); } set { if (value != HasBorder(3)) SetBorder(3, value); } }
    public bool SelectionBorderOutside
    {
      get { return HasBorder(0) && HasBorder(1) && HasBorder(2) && HasBorder(3); }
      set
      {
        // Turning the outside border on acts unless all four sides are already on; turning it off
        // acts when any side is on.
        bool any = HasBorder(0) || HasBorder(1) || HasBorder(2) || HasBorder(3);
        if (value ? !SelectionBorderOutside : any) SetBorder(-1, value);
      }
    }

    /// <summary>Takes the selected text out of every inline format element.</summary>
    public void ClearSelectionFormatting()
    {
      if (_caret.IsEmpty) return;
      ChangeKeepingSelection(() =>
      {
        // With no selection the word at the caret is cleared.
        List<HtmlNode> nodes = SplitSelection();
        UnwrapNodes(nodes, InlineFormatTags);
      });
    }

    #endregion

    #region Insert

    private void InsertElementAtCaret(HtmlNode el, bool block)
    {
      // The bracketing change covers removing the selection or the picked element as well as the
      // insert.
      BeginChange();
      if (HasSelection || _selectedElement != null) RemoveSelected();
      HtmlNode b = BlockOf(_caret.Node);
      HtmlNode right;
      // Container blocks are not split; el goes in inline at the caret.
      if (block && b != null && !IsContainerBlock(b))
      {
        // SplitTree leaves the part after the caret in clone. el goes directly after b, and b is
        // removed if the caret was at its start.
        HtmlNode clone = SplitTree(_caret, b);
        b.ParentNode.InsertAfter(el, b);
        if (IsEmptyElement(b)) b.Remove();
        if (IsEmptyElement(clone))
        {
          // nothing stood after the caret: no empty copy of the paragraph stays behind, unless
          // the page would end in the new element (a place to type after it)
          HtmlNode next = clone.NextSibling;
          while (next != null && IsText(next) && TextOf(next).Trim().Length == 0) next = next.NextSibling;
          // An empty clone is dropped when a node other than whitespace text follows. Otherwise it
          // stays as a place to type, and a heading copy is renamed p.
          if (next != null) { clone.Remove(); clone = null; }
          else if (clone.Name.Length == 2 && clone.Name[0] == 'h') clone.Name = "p";
        }
        DomChanged();
        Normalize();
        if (clone == null)
        {
          // Without a clone the caret moves to the first text after el, or to the page's last
          // position.
          right = Texts.FirstOrDefault(t => IsAfter(t, el)) ?? LastPos().Node;
        }
        else
        {
          right = clone.Descendants().FirstOrDefault(IsText);
          // A clone with no text gets an empty text node, so the caret has somewhere to stand.
          if (right == null) { right = _doc.CreateTextNode(""); clone.AppendChild(right); }
        }
      }
      else
        right = InsertNodeAt(_caret, el);
      DomChanged();
      _anchor = _caret = new TextPos(right, 0);
      EndChange();
    }

    /// <summary>True when text node t comes after element el in document order (and outside it).</summary>
    private bool IsAfter(HtmlNode t, HtmlNode el)
    {
      // Compares, under the common ancestor, the positions of the children that lead to each node.
      // Text inside el is never after it.
      if (IsAncestor(el, t)) return false;
      HtmlNode common = CommonAncestor(t, el);
      HtmlNode a = ChildOn(common, el), b = ChildOn(common, t);
      return common.ChildNodes.IndexOf(b) > common.ChildNodes.IndexOf(a);
    }

    public void InsertBreak()
    {
      if (_caret.IsEmpty) return;
      InsertElementAtCaret(_doc.CreateElement("br"), false);
    }

    public void InsertLine()
    {
      if (_caret.IsEmpty) return;
      InsertElementAtCaret(_doc.CreateElement("hr"), true);
    }

    /// <summary>
    /// Inserts a picture, or with a picture picked changes its properties; with showDialog the
    /// user picks the file and properties. The path is made relative to the page.
    /// </summary>
    public void InsertImage(bool showDialog, string fileName)
    {
      if (_caret.IsEmpty) return;
      // With an img picked, its attributes fill the dialog and it is changed in place; otherwise a
      // new img is built. alt is de-entitized for display.
      HtmlNode img = _selectedElement != null && _selectedElement.Name == "img" ? _selectedElement : null;
      PictureDialog.Picture pic = new PictureDialog.Picture { Source = fileName ?? "" };
      if (img != null)
      {
        pic.Source = img.GetAttributeValue("src", "");
        pic.Alt = HtmlEntity.DeEntitize(img.GetAttributeValue("alt", ""));
        pic.Width = img.GetAttributeValue("width", "");
        pic.Height = img.GetAttributeValue("height", "");
        pic.Border = img.GetAttributeValue("border", "");
        pic.Align = img.GetAttributeValue("align", "");
      }
      // Cancel or an empty source does nothing. Without the dialog, fileName is used as given,
      // with null treated as "".
      if (showDialog && !PictureDialog.Edit(ContainerControl ?? FindForm(), pic, BaseDirectory())) return;
      if (string.IsNullOrEmpty(pic.Source)) return;
      string src = RelativeToPage(pic.Source);
      Action<HtmlNode> apply = n =>
      {
        n.SetAttributeValue("src", src);
        // An empty alt falls back to the file name: "images/logo.png" gives "logo".
        n.SetAttributeValue("alt", string.IsNullOrEmpty(pic.Alt) ? Path.GetFileNameWithoutExtension(src) : pic.Alt);
        SetOrRemove(n, "width", pic.Width);
        SetOrRemove(n, "height", pic.Height);
        SetOrRemove(n, "border", pic.Border);
        SetOrRemove(n, "align", pic.Align);
      };
      if (img != null)
      {
        ChangeKeepingSelection(() => apply(img));
        return;
      }
      HtmlNode el = _doc.CreateElement("img");
      apply(el);
      InsertElementAtCaret(el, false);
    }

    internal string RelativeToPage(string path)
    {
      string dir = BaseDirectory();
      // Relative paths, or a page without a base directory, only get their backslashes turned into
      // slashes.
      if (dir == null || !Path.IsPathRooted(path)) return path.Replace('\\', '/');
      try
      {
        // The trailing slash makes the directory itself the base. With base C:\site,
        // C:\site\img\a.png gives "img/a.png" and C:\other\b.png gives "../other/b.png".
        // UnescapeDataString turns %20 back into spaces, and any exception falls back to the slash
        // form.
        Uri from = new Uri(dir.TrimEnd('/', '\\') + "/");
        Uri to = new Uri(Path.GetFullPath(path));
        return Uri.UnescapeDataString(from.MakeRelativeUri(to).ToString());
      }
      catch (Exception) { return path.Replace('\\', '/'); }
    }

    /// <summary>Wraps the selection (or a picked image) in a link to href; with nothing selected the address itself is inserted as the link.</summary>
    internal void MakeLink(string href)
    {
      // A picked image with no text selection is wrapped in the link by itself.
      if (_selectedElement != null && !HasSelection)
      {
        HtmlNode img = _selectedElement;
        ChangeKeepingSelection(() =>
        {
          HtmlNode a = _doc.CreateElement("a");
          a.SetAttributeValue("href", href);
          img.ParentNode.InsertBefore(a, img);
          img.Remove();
          a.AppendChild(img);
        });
        return;
      }
      // With nothing selected, the address itself becomes the link's text, and the caret goes to
      // the node InsertNodeAt returns.
      if (!HasSelection)
      {
        BeginChange();
        HtmlNode a = _doc.CreateElement("a");
        a.SetAttributeValue("href", href);
        a.AppendChild(_doc.CreateTextNode(href));
        HtmlNode right = InsertNodeAt(_caret, a);
        _anchor = _caret = new TextPos(right, 0);
        EndChange();
        return;
      }
      ChangeKeepingSelection(() =>
      {
        List<HtmlNode> nodes = SplitSelection();
        // Links are taken off the selected text first, so links never nest. After wrapping,
        // neighbours with the same href merge into one a.
        UnwrapNodes(nodes, new[] { "a" });
        WrapNodes(nodes, () => { HtmlNode a = _doc.CreateElement("a"); a.SetAttributeValue("href", href); return a; });
      });
    }

    public void InsertHyperlink()
    {
      if (_caret.IsEmpty) return;
      string current = "http://";
      HtmlNode a = _caret.IsEmpty ? null : Ancestor(_caret.Node, "a");
      if (a != null && a.Attributes["href"] != null) current = a.GetAttributeValue("href", current);
      string href = InputDialog.Ask(ContainerControl ?? FindForm(), "Hyperlink", "Address:", current);
      if (string.IsNullOrEmpty(href)) return;
      MakeLink(href);
    }

    /// <summary>The names of the page's bookmarks (a name="…").</summary>
    internal List<string> Bookmarks()
    {
      // Distinct non-empty name values of all a elements, in document order.
      return _doc.DocumentNode.Descendants("a").Select(a => a.GetAttributeValue("name", "")).Where(n => n.Length > 0).Distinct().ToList();
    }

    public void InsertHyperlinkToBookmark()
    {
      if (_caret.IsEmpty) return;
      List<string> names = Bookmarks();
      if (names.Count == 0)
      {
        MessageBox.Show(ContainerControl ?? FindForm(), "The page has no bookmarks.", "Hyperlink to Bookmark", MessageBoxButtons.OK, MessageBoxIcon.Information);
        return;
      }
      string name = ListDialog.Choose(ContainerControl ?? FindForm(), "Hyperlink to Bookmark", "Bookmark:", names);
      if (string.IsNullOrEmpty(name)) return;
      // The "#" prefix makes the link point to the bookmark on this page.
      MakeLink("#" + name);
    }

    public void InsertBookmark()
    {
      if (_caret.IsEmpty) return;
      string name = InputDialog.Ask(ContainerControl ?? FindForm(), "Bookmark", "Bookmark name:", "");
      if (string.IsNullOrWhiteSpace(name)) return;
      // " my mark " becomes "my_mark".
      InsertBookmarkNamed(name.Trim().Replace(' ', '_'));
    }

    internal void InsertBookmarkNamed(string name)
    {
      // With a selection, only the first selected text node goes inside the named anchor. Without
      // one, an empty anchor is inserted inline at the caret.
      if (HasSelection)
      {
        ChangeKeepingSelection(() =>
        {
          List<HtmlNode> nodes = SplitSelection();
          if (nodes.Count == 0) return;
          HtmlNode a = _doc.CreateElement("a");
          a.SetAttributeValue("name", name);
          nodes[0].ParentNode.InsertBefore(a, nodes[0]);
          nodes[0].Remove();
          a.AppendChild(nodes[0]);
        });
        return;
      }
      HtmlNode anchor = _doc.CreateElement("a");
      anchor.SetAttributeValue("name", name);
      InsertElementAtCaret(anchor, false);
    }

    public void InsertSymbol()
    {
      if (_caret.IsEmpty) return;
      string s = SymbolDialog.Choose(ContainerControl ?? FindForm());
      if (string.IsNullOrEmpty(s)) return;
      BeginChange();
      // The symbol replaces any selection, and caret and anchor both go to the position
      // InsertTextAt returns.
      RemoveSelected();
      _caret = _anchor = InsertTextAt(_caret, s);
      EndChange();
    }

    #endregion
  }
}
