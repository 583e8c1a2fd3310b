using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using HtmlAgilityPack;

namespace quavitra
{
  /// <summary>A caret place: a text node of the page and a character offset in it.</summary>
  internal struct TextPos
  {
    public HtmlNode Node;
    public int Offset;
    public TextPos(HtmlNode node, int offset) { Node = node; Offset = offset; }
    public bool IsEmpty { get { return Node == null; } }
  }

  /// <summary>The page's DOM and the rules every command rests on.</summary>
  public partial class HtmlEditorControl
  {
    private HtmlDocument _doc;
    private List<HtmlNode> _texts;          // content text nodes, document order
    private Dictionary<HtmlNode, int> _textIndex;
    private List<int> _textStart;           // global index of each text node's first character
    private TextPos _anchor, _caret;
    private HtmlNode _selectedElement;      // an img (or table) picked as a whole

    private static readonly HashSet<string> BlockTags = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
      "p","div","h1","h2","h3","h4","h5","h6","ul","ol","li","table","tr","td","th","thead","tbody","tfoot",
      "caption","blockquote","pre","hr","body","html","center","address","dl","dt","dd","form","fieldset",
      "section","article","header","footer","nav","aside","main","figure","figcaption","colgroup","col" };
    private static readonly HashSet<string> HiddenTags = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
      "script","style","head","title","noscript","select","option","textarea","iframe","object","map" };
    private static readonly HashSet<string> AtomicTags = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
      "img","br","hr","input","table" };

    internal static bool IsBlock(HtmlNode n) { return n != null && n.NodeType == HtmlNodeType.Element && BlockTags.Contains(n.Name); }
    internal static bool IsText(HtmlNode n) { return n != null && n.NodeType == HtmlNodeType.Text; }
    internal static string TextOf(HtmlNode n) { return ((HtmlTextNode)n).Text ?? ""; }
    internal static void SetText(HtmlNode n, string s) { ((HtmlTextNode)n).Text = s; }

    internal HtmlDocument Document { get { return _doc; } }

    internal HtmlNode Body
    {
      get { return _doc.DocumentNode.SelectSingleNode("//body"); }
    }

    #region Loading and writing

    /// <summary>Parses the page, gives it a body, and decodes the text nodes so that edits work on plain characters.</summary>
    private void ParseInto(string html)
    {
      HtmlDocument doc = new HtmlDocument();
      doc.OptionDefaultStreamEncoding = Encoding.UTF8;
      doc.LoadHtml(html ?? "");
      HtmlNode body = doc.DocumentNode.SelectSingleNode("//body");
      if (body == null)
      {
        HtmlNode root = doc.DocumentNode.SelectSingleNode("//html");
        body = doc.CreateElement("body");
        HtmlNode holder = root ?? doc.DocumentNode;
        foreach (HtmlNode c in holder.ChildNodes.ToList())
        {
          if (c.NodeType == HtmlNodeType.Comment && holder == doc.DocumentNode) continue;
          if (c.NodeType == HtmlNodeType.Element && (c.Name == "head" || c.Name == "html")) continue;
          c.Remove();
          body.AppendChild(c);
        }
        if (root == null)
        {
          root = doc.CreateElement("html");
          doc.DocumentNode.AppendChild(root);
          root.AppendChild(body);
        }
        else
          root.AppendChild(body);
      }
      foreach (HtmlNode t in doc.DocumentNode.Descendants().Where(IsText).ToList())
        if (!InRawText(t))
          SetText(t, HtmlEntity.DeEntitize(TextOf(t)));
      _doc = doc;
      _selectedElement = null;
      DomChanged();
      TextPos first = FirstPos();
      _anchor = _caret = first;
    }

    private static bool InRawText(HtmlNode t)
    {
      for (HtmlNode p = t.ParentNode; p != null; p = p.ParentNode)
        if (p.Name == "script" || p.Name == "style") return true;
      return false;
    }

    internal static string Encode(string s)
    {
      StringBuilder sb = new StringBuilder(s.Length);
      foreach (char c in s)
      {
        switch (c)
        {
          case '&': sb.Append("&amp;"); break;
          case '<': sb.Append("&lt;"); break;
          case '>': sb.Append("&gt;"); break;
          case '\u00a0': sb.Append("&nbsp;"); break;
          default: sb.Append(c); break;
        }
      }
      return sb.ToString();
    }

    /// <summary>The page as HTML: text nodes are written encoded again.</summary>
    private string WriteSource()
    {
      List<KeyValuePair<HtmlNode, string>> saved = new List<KeyValuePair<HtmlNode, string>>();
      foreach (HtmlNode t in _doc.DocumentNode.Descendants().Where(IsText).ToList())
      {
        if (InRawText(t)) continue;
        string s = TextOf(t);
        saved.Add(new KeyValuePair<HtmlNode, string>(t, s));
        SetText(t, Encode(s));
      }
      string html = _doc.DocumentNode.OuterHtml;
      foreach (KeyValuePair<HtmlNode, string> kv in saved) SetText(kv.Key, kv.Value);
      return html;
    }

    #endregion

    #region Content text nodes

    /// <summary>Called after every change of the DOM: the text list and the layout are rebuilt on next use.</summary>
    internal void DomChanged()
    {
      _texts = null;
      _layoutValid = false;
    }

    private bool IsContentText(HtmlNode t)
    {
      for (HtmlNode p = t.ParentNode; p != null; p = p.ParentNode)
      {
        if (p.NodeType == HtmlNodeType.Element && HiddenTags.Contains(p.Name)) return false;
        if (p.Name == "body") break;
        if (p.ParentNode == null) return false;
      }
      string s = TextOf(t);
      if (s.Length == 0) return true;
      if (s.Trim(' ', '\t', '\r', '\n').Length > 0) return true;
      if (t.ParentNode != null && !IsBlock(t.ParentNode)) return true;
      return IsInlineSibling(t.PreviousSibling) || IsInlineSibling(t.NextSibling);
    }

    private static bool IsInlineSibling(HtmlNode n)
    {
      if (n == null) return false;
      if (n.NodeType == HtmlNodeType.Text) return TextOf(n).Trim(' ', '\t', '\r', '\n').Length > 0;
      return n.NodeType == HtmlNodeType.Element && !IsBlock(n);
    }

    /// <summary>Puts an empty text node into every block that has no place for the caret, so that it can be typed into.</summary>
    private void Normalize()
    {
      HtmlNode body = Body;
      if (body == null) return;
      List<HtmlNode> blocks = new List<HtmlNode>();
      blocks.Add(body);
      blocks.AddRange(body.Descendants().Where(n => n.NodeType == HtmlNodeType.Element &&
        (n.Name == "p" || n.Name == "div" || n.Name == "li" || n.Name == "td" || n.Name == "th" || n.Name == "caption" ||
         n.Name == "blockquote" || n.Name == "pre" || n.Name == "center" || (n.Name.Length == 2 && n.Name[0] == 'h' && char.IsDigit(n.Name[1])))));
      foreach (HtmlNode b in blocks)
      {
        if (b.Descendants().Any(n => (n.NodeType == HtmlNodeType.Element && (IsBlock(n) || n.Name == "img"))
                                  || (IsText(n) && IsContentText(n))))
          continue;
        b.AppendChild(_doc.CreateTextNode(""));
      }
      // after an img or br that ends its block, a place to type
      foreach (HtmlNode a in body.Descendants().Where(n => n.Name == "img" || n.Name == "br").ToList())
      {
        HtmlNode next = a.NextSibling;
        while (next != null && IsText(next) && TextOf(next).Trim().Length == 0 && TextOf(next).Length > 0) next = next.NextSibling;
        if (next == null || IsBlock(next))
          a.ParentNode.InsertAfter(_doc.CreateTextNode(""), a);
      }
    }

    internal List<HtmlNode> Texts
    {
      get
      {
        if (_texts == null) BuildTexts();
        return _texts;
      }
    }

    private void BuildTexts()
    {
      Normalize();
      _texts = new List<HtmlNode>();
      _textIndex = new Dictionary<HtmlNode, int>();
      _textStart = new List<int>();
      int g = 0;
      bool brk = false;
      HtmlNode body = Body;
      if (body != null) Walk(body, ref g, ref brk);
      _caret = Repair(_caret);
      _anchor = Repair(_anchor);
    }

    /// <summary>
    /// A place on a node that is no (longer a) content text node moves to the nearest content
    /// text after it (or before it at the page's end), so that commands always have a caret.
    /// </summary>
    private TextPos Repair(TextPos p)
    {
      if (p.Node == null || _textIndex.ContainsKey(p.Node) || _texts.Count == 0) return p;
      if (IsAncestor(_doc.DocumentNode, p.Node))
      {
        HtmlNode before = null;
        bool passed = false;
        foreach (HtmlNode n in Body.Descendants())
        {
          if (n == p.Node) { passed = true; continue; }
          if (!_textIndex.ContainsKey(n)) continue;
          if (passed) return new TextPos(n, 0);
          before = n;
        }
        if (before != null) return new TextPos(before, TextOf(before).Length);
      }
      HtmlNode last = _texts[_texts.Count - 1];
      return new TextPos(last, TextOf(last).Length);
    }

    private void Walk(HtmlNode n, ref int g, ref bool brk)
    {
      foreach (HtmlNode c in n.ChildNodes)
      {
        if (c.NodeType == HtmlNodeType.Text)
        {
          if (!IsContentText(c)) continue;
          if (brk && _texts.Count > 0) g++;
          brk = false;
          _textIndex[c] = _texts.Count;
          _texts.Add(c);
          _textStart.Add(g);
          g += TextOf(c).Length;
        }
        else if (c.NodeType == HtmlNodeType.Element)
        {
          if (HiddenTags.Contains(c.Name)) continue;
          bool block = IsBlock(c);
          if (block || c.Name == "br" || c.Name == "img") brk = true;
          Walk(c, ref g, ref brk);
          if (block || c.Name == "img") brk = true;
        }
      }
    }

    internal int IndexOf(HtmlNode t)
    {
      List<HtmlNode> l = Texts;
      int i;
      return t != null && _textIndex.TryGetValue(t, out i) ? i : -1;
    }

    internal int Compare(TextPos a, TextPos b)
    {
      int ia = IndexOf(a.Node), ib = IndexOf(b.Node);
      if (ia != ib) return ia.CompareTo(ib);
      return a.Offset.CompareTo(b.Offset);
    }

    internal int ToGlobal(TextPos p)
    {
      int i = IndexOf(p.Node);
      if (i < 0) return 0;
      return _textStart[i] + Math.Min(p.Offset, TextOf(p.Node).Length);
    }

    internal TextPos FromGlobal(int g, bool preferNext = false)
    {
      List<HtmlNode> l = Texts;
      if (l.Count == 0) return new TextPos();
      for (int i = 0; i < l.Count; i++)
      {
        int len = TextOf(l[i]).Length;
        if (g < _textStart[i] + len || (!preferNext || i == l.Count - 1) && g == _textStart[i] + len)
          return new TextPos(l[i], Math.Max(0, g - _textStart[i]));
      }
      HtmlNode last = l[l.Count - 1];
      return new TextPos(last, TextOf(last).Length);
    }

    internal TextPos FirstPos()
    {
      List<HtmlNode> l = Texts;
      return l.Count == 0 ? new TextPos() : new TextPos(l[0], 0);
    }

    internal TextPos LastPos()
    {
      List<HtmlNode> l = Texts;
      return l.Count == 0 ? new TextPos() : new TextPos(l[l.Count - 1], TextOf(l[l.Count - 1]).Length);
    }

    internal TextPos SelStart { get { return Compare(_anchor, _caret) <= 0 ? _anchor : _caret; } }
    internal TextPos SelEnd { get { return Compare(_anchor, _caret) <= 0 ? _caret : _anchor; } }
    internal bool HasSelection { get { return !_anchor.IsEmpty && !_caret.IsEmpty && Compare(_anchor, _caret) != 0; } }

    /// <summary>Sets the selection by document positions (a test and the commands use this).</summary>
    internal void Select(TextPos anchor, TextPos caret)
    {
      _anchor = anchor; _caret = caret; _selectedElement = null; _selectedCells = null;
      OnSelectionMoved();
    }

    internal void SelectGlobal(int anchor, int caret)
    {
      Select(FromGlobal(anchor), FromGlobal(caret));
    }

    /// <summary>The content text nodes between two positions, in document order.</summary>
    internal List<HtmlNode> TextsBetween(TextPos s, TextPos e)
    {
      List<HtmlNode> l = Texts;
      int a = IndexOf(s.Node), b = IndexOf(e.Node);
      List<HtmlNode> r = new List<HtmlNode>();
      for (int i = Math.Max(0, a); i <= b && i < l.Count; i++) r.Add(l[i]);
      return r;
    }

    #endregion

    #region Structure helpers

    internal static HtmlNode BlockOf(HtmlNode n)
    {
      for (HtmlNode p = n.ParentNode; p != null; p = p.ParentNode)
        if (IsBlock(p)) return p;
      return null;
    }

    internal static HtmlNode Ancestor(HtmlNode n, params string[] names)
    {
      for (HtmlNode p = n == null ? null : (n.NodeType == HtmlNodeType.Element ? n : n.ParentNode); p != null; p = p.ParentNode)
        if (p.NodeType == HtmlNodeType.Element && names.Contains(p.Name)) return p;
      return null;
    }

    /// <summary>The table cell n stands in (a td or th in a row of a table), null outside one.</summary>
    internal static HtmlNode CellOf(HtmlNode n)
    {
      HtmlNode c = Ancestor(n, "td", "th");
      HtmlNode tr = c == null ? null : c.ParentNode;
      if (tr == null || tr.Name != "tr" || tr.ParentNode == null) return null;
      string holder = tr.ParentNode.Name;
      return holder == "table" || holder == "tbody" || holder == "thead" || holder == "tfoot" ? c : null;
    }

    internal static bool IsAncestor(HtmlNode anc, HtmlNode n)
    {
      for (HtmlNode p = n; p != null; p = p.ParentNode) if (p == anc) return true;
      return false;
    }

    internal static HtmlNode CommonAncestor(HtmlNode a, HtmlNode b)
    {
      HashSet<HtmlNode> set = new HashSet<HtmlNode>();
      for (HtmlNode p = a; p != null; p = p.ParentNode) set.Add(p);
      for (HtmlNode p = b; p != null; p = p.ParentNode) if (set.Contains(p)) return p;
      return null;
    }

    /// <summary>The ancestor of n (or n) whose parent is container.</summary>
    internal static HtmlNode ChildOn(HtmlNode container, HtmlNode n)
    {
      for (HtmlNode p = n; p != null; p = p.ParentNode) if (p.ParentNode == container) return p;
      return null;
    }

    internal static bool IsEmptyElement(HtmlNode e)
    {
      return !e.Descendants().Any(n => (IsText(n) && TextOf(n).Trim().Length > 0)
        || (n.NodeType == HtmlNodeType.Element && (AtomicTags.Contains(n.Name) || (n.Name == "a" && n.Attributes["name"] != null))));
    }

    /// <summary>Splits a text node; the node keeps [0, offset), the returned new node holds the rest.</summary>
    internal HtmlNode SplitText(HtmlNode t, int offset)
    {
      string s = TextOf(t);
      HtmlNode n2 = _doc.CreateTextNode(s.Substring(offset));
      SetText(t, s.Substring(0, offset));
      t.ParentNode.InsertAfter(n2, t);
      DomChanged();
      return n2;
    }

    /// <summary>
    /// Splits the tree at a position up to and including limit: limit keeps what stands before the
    /// position, the returned shallow copy of limit (inserted after it) what stands after.
    /// </summary>
    internal HtmlNode SplitTree(TextPos p, HtmlNode limit)
    {
      HtmlNode right = SplitText(p.Node, p.Offset);
      HtmlNode cur = right;
      HtmlNode parent = right.ParentNode;
      while (true)
      {
        HtmlNode clone = parent.CloneNode(false);
        clone.Attributes.Remove("id");
        List<HtmlNode> move = new List<HtmlNode>();
        for (HtmlNode s = cur; s != null; s = s.NextSibling) move.Add(s);
        foreach (HtmlNode m in move) { m.Remove(); clone.AppendChild(m); }
        parent.ParentNode.InsertAfter(clone, parent);
        if (parent == limit) { DomChanged(); return clone; }
        cur = clone;
        parent = clone.ParentNode;
      }
    }

    /// <summary>Inserts a node at a position (splitting the text node); returns the text after it.</summary>
    internal HtmlNode InsertNodeAt(TextPos p, HtmlNode node)
    {
      HtmlNode right = SplitText(p.Node, p.Offset);
      right.ParentNode.InsertBefore(node, right);
      DomChanged();
      return right;
    }

    #endregion

    #region Text editing

    internal TextPos InsertTextAt(TextPos p, string text)
    {
      string s = TextOf(p.Node);
      int off = Math.Min(p.Offset, s.Length);
      if (text == " ")
      {
        // a typed space must stay visible: next to another space, or at a block edge, it is a non-breaking one
        bool prevSpace = off == 0 ? true : char.IsWhiteSpace(s[off - 1]);
        bool nextSpace = off < s.Length && char.IsWhiteSpace(s[off]);
        if (prevSpace || nextSpace || off == s.Length) text = "\u00a0";
      }
      else if (off > 0 && s[off - 1] == '\u00a0')
      {
        // the first of the spaces typed before a word may break the line again
        int k = off - 1;
        while (k > 0 && s[k - 1] == '\u00a0') k--;
        if (k > 0 && !char.IsWhiteSpace(s[k - 1])) s = s.Substring(0, k) + " " + s.Substring(k + 1);
      }
      SetText(p.Node, s.Substring(0, off) + text + s.Substring(off));
      DomChanged();
      return new TextPos(p.Node, off + text.Length);
    }

    /// <summary>
    /// Deletes the content between two positions (s before e). Blocks that the range joins are
    /// merged; across table cells only the text is cleared so that the grid stays whole.
    /// </summary>
    internal TextPos DeleteRange(TextPos s, TextPos e)
    {
      if (Compare(s, e) >= 0) return s;
      if (s.Node == e.Node)
      {
        string t = TextOf(s.Node);
        SetText(s.Node, t.Substring(0, s.Offset) + t.Substring(e.Offset));
        DomChanged();
        return s;
      }
      HtmlNode cs = CellOf(s.Node), ce = CellOf(e.Node);
      if (cs != ce)
      {
        foreach (HtmlNode t in TextsBetween(s, e))
        {
          string x = TextOf(t);
          if (t == s.Node) SetText(t, x.Substring(0, s.Offset));
          else if (t == e.Node) SetText(t, x.Substring(e.Offset));
          else SetText(t, "");
        }
        DomChanged();
        return s;
      }
      SetText(s.Node, TextOf(s.Node).Substring(0, s.Offset));
      SetText(e.Node, TextOf(e.Node).Substring(e.Offset));
      HtmlNode common = CommonAncestor(s.Node, e.Node);
      HtmlNode leftTop = ChildOn(common, s.Node), rightTop = ChildOn(common, e.Node);
      for (HtmlNode n = s.Node; n.ParentNode != common; n = n.ParentNode)
        while (n.NextSibling != null) n.NextSibling.Remove();
      for (HtmlNode n = e.Node; n.ParentNode != common; n = n.ParentNode)
        while (n.PreviousSibling != null) n.PreviousSibling.Remove();
      while (leftTop.NextSibling != null && leftTop.NextSibling != rightTop) leftTop.NextSibling.Remove();
      HtmlNode bs = BlockOf(s.Node), be = BlockOf(e.Node);
      if (bs != be && be != null && bs != null)
      {
        // the line of e joins the block of s
        HtmlNode runStart = ChildOn(be, e.Node);
        List<HtmlNode> run = new List<HtmlNode>();
        for (HtmlNode x = runStart; x != null && !IsBlock(x); x = x.NextSibling) run.Add(x);
        HtmlNode anchor = ChildOn(bs, s.Node);
        HtmlNode after = anchor;
        foreach (HtmlNode x in run)
        {
          x.Remove();
          after.ParentNode.InsertAfter(x, after);
          after = x;
        }
        RemoveEmptyUp(be);
      }
      DomChanged();
      return s;
    }

    private static void RemoveEmptyUp(HtmlNode n)
    {
      while (n != null && n.ParentNode != null && n.Name != "body" && n.Name != "td" && n.Name != "th" && n.Name != "html"
             && n.Name != "caption" && IsEmptyElement(n))
      {
        HtmlNode p = n.ParentNode;
        n.Remove();
        n = p;
      }
    }

    /// <summary>Enter: the block at the caret is split in two (an inline run in body or a cell is made a paragraph first).</summary>
    internal TextPos SplitBlockAt(TextPos p)
    {
      HtmlNode block = BlockOf(p.Node);
      if (block == null) return p;
      if (block.Name == "li" && IsEmptyElement(block) && block.ParentNode != null)
      {
        // Enter on an empty list item ends the list
        LiftOutOfList(block);
        return p;
      }
      if (block.Name == "body" || block.Name == "td" || block.Name == "th" || block.Name == "caption"
          || block.Name == "blockquote" || block.Name == "div" && block.ChildNodes.Any(IsBlock))
      {
        // wrap the inline run around the caret into a paragraph
        block = MakeParagraph(p.Node, block);
      }
      HtmlNode right = SplitTree(p, block);
      if (right.Name.Length == 2 && right.Name[0] == 'h' && IsEmptyElement(right))
      {
        // after a heading comes a normal paragraph
        HtmlNode para = _doc.CreateElement("p");
        right.ParentNode.ReplaceChild(para, right);
        right = para;
      }
      DomChanged();
      Normalize();
      HtmlNode firstText = right.Descendants().FirstOrDefault(n => IsText(n) && IsContentText(n));
      if (firstText == null) { firstText = _doc.CreateTextNode(""); right.AppendChild(firstText); }
      DomChanged();
      return new TextPos(firstText, 0);
    }

    /// <summary>The text of a range: blocks and breaks give line ends.</summary>
    internal string TextBetween(TextPos s, TextPos e)
    {
      StringBuilder sb = new StringBuilder();
      List<HtmlNode> l = TextsBetween(s, e);
      for (int i = 0; i < l.Count; i++)
      {
        HtmlNode t = l[i];
        string x = TextOf(t);
        int a = t == s.Node ? s.Offset : 0;
        int b = t == e.Node ? e.Offset : x.Length;
        if (i > 0 && _textStart[IndexOf(t)] > _textStart[IndexOf(l[i - 1])] + TextOf(l[i - 1]).Length) sb.Append("\r\n");
        if (b > a) sb.Append(x.Substring(a, b - a));
      }
      return sb.ToString().Replace('\u00a0', ' ');
    }

    /// <summary>A copy of the selected part of the page as HTML.</summary>
    internal string HtmlBetween(TextPos s, TextPos e)
    {
      if (s.Node == null || e.Node == null) return "";
      string src = WriteSource();
      using (HtmlEditorControl scratch = new HtmlEditorControl())
        return CopyOfRange(scratch, src, ToGlobal(s), ToGlobal(e));
    }

    private static string CopyOfRange(HtmlEditorControl scratch, string src, int gs, int ge)
    {
      scratch.ParseInto(src);
      TextPos se = scratch.FromGlobal(ge);
      // cut away what follows, then what precedes the range
      scratch.DeleteRange(se, scratch.LastPos());
      scratch.DeleteRange(scratch.FirstPos(), scratch.FromGlobal(gs));
      string html = scratch.WriteSource();
      HtmlDocument d = new HtmlDocument();
      d.LoadHtml(html);
      HtmlNode b2 = d.DocumentNode.SelectSingleNode("//body");
      return b2 == null ? "" : b2.InnerHtml.Trim();
    }

    #endregion
  }
}
