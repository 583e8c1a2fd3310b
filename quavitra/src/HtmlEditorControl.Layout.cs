/*
 * Turns the parsed page into things to draw: text fragments, rectangles (fills, rules, borders,
 * list markers, images) and caret stops. EnsureLayout starts at the body and hands it to
 * LayoutBlock. LayoutBlock sends nested blocks to LayoutChildBlock and inline content to
 * CollectInline, which builds atoms; FlushLine then wraps the atoms into lines and writes Frags,
 * Boxes and Stops into the shared lists. The result is reused while _layoutValid is set and the
 * width is unchanged. Stops, also grouped per text node in _stopsOf, map document positions to
 * points and back for the caret and hit testing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using HtmlAgilityPack;

namespace quavitra
{
  /// <summary>Plain drawing of the page: blocks become lines of text runs, tables grids, img boxes.</summary>
  public partial class HtmlEditorControl
  {
    /// <summary>
    /// Character style passed down the tree; Copy is a memberwise clone, so a child can change
    /// fields without touching its parent's. FontStyle combines only the four decoration flags:
    /// Sub, Sup and Pre are applied elsewhere.
    /// </summary>
    internal class RunStyle
    {
      public string Family = "Arial";
      public float Size = 10f;
      public bool Bold, Italic, Underline, Strike, Sub, Sup, Pre;
      public Color Fore = Color.Black, Back = Color.Empty;
      public RunStyle Copy() { return (RunStyle)MemberwiseClone(); }
      public FontStyle FontStyle
      {
        get
        {
          FontStyle f = FontStyle.Regular;
          if (Bold) f |= FontStyle.Bold;
          if (Italic) f |= FontStyle.Italic;
          if (Underline) f |= FontStyle.Underline;
          if (Strike) f |= FontStyle.Strikeout;
          return f;
        }
      }
    }

    /// <summary>
    /// One placed word. Raw always has one more entry than Text, because the end offset is added
    /// too, and its offsets can skip collapsed white space: in "a   b" the word "a " has Raw
    /// [0,1,2] and "b" has Raw [4,5].
    /// </summary>
    internal class Frag
    {
      public HtmlNode Node;
      public string Text;
      public int[] Raw;       // raw offset of each shown character, and one past the last
      public float[] CharX;   // x of each character edge, relative to X
      public Font Font;
      public Color Fore, Back;
      public float X, Y, W, H;
    }

    /// <summary>
    /// A rectangle to draw: a background fill, a rule (Line, with zero width or height), an image
    /// or its outline, or a list marker whose Label is drawn in the Border colour. Node ties it
    /// back to its element for hit testing.
    /// </summary>
    internal class Box
    {
      public RectangleF R;
      public Color Fill = Color.Empty, Border = Color.Empty;
      public float BorderWidth = 1;
      public HtmlNode Node;
      public Image Image;
      public bool Line;  // hr
      public bool Bullet;
      public string Label;
    }

    /// <summary>
    /// A place the caret can stand: an offset in Node's raw text, the x of that character edge, and
    /// the top and height of its whole line.
    /// </summary>
    internal class Stop
    {
      public HtmlNode Node;
      public int Offset;
      public float X, Y, H;
    }

    /// <summary>
    /// The unit of line breaking: a word with its optional trailing space, a forced Break, an empty
    /// Placeholder that still gives a text node a caret stop, or an img/input box that has a 1 px
    /// margin on each side.
    /// </summary>
    private class Atom
    {
      public HtmlNode Node;
      public string Text;
      public List<int> Raw;
      public RunStyle Style;
      public Font Font;
      public float W, H;
      public bool Break, Placeholder, Space;
      public HtmlNode Img;
      public float ImgW, ImgH;
      public string Label;   // list marker
    }

    private bool _layoutValid;
    private List<Frag> _frags = new List<Frag>();
    private List<Box> _boxes = new List<Box>();
    private List<Stop> _stops = new List<Stop>();
    /// <summary>
    /// The same stops as _stops, split per node and kept in layout order, which StopFor relies on.
    /// </summary>
    private Dictionary<HtmlNode, List<Stop>> _stopsOf = new Dictionary<HtmlNode, List<Stop>>();
    private float _docHeight;
    /// <summary>
    /// The width of the last layout; when the width changes, EnsureLayout lays the page out again.
    /// </summary>
    private int _layoutWidth;
    /// <summary>
    /// A one-pixel bitmap whose Graphics (_mg) measures text outside of painting.
    /// </summary>
    private static Bitmap _measureBmp = new Bitmap(1, 1);
    private Graphics _mg;
    private Dictionary<string, Font> _fonts = new Dictionary<string, Font>();
    private Dictionary<string, Image> _images = new Dictionary<string, Image>();
    /// <summary>
    /// A typographic format that counts trailing spaces and never wraps, so a word's width includes
    /// its space.
    /// </summary>
    private static readonly StringFormat Typo = MakeFormat();

    private static StringFormat MakeFormat()
    {
      StringFormat f = (StringFormat)StringFormat.GenericTypographic.Clone();
      f.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoWrap;
      return f;
    }

    /// <summary>
    /// Returns a cached font for the family, effective size and style. Sub and sup text is 3/4 size
    /// (10 pt becomes 7.5 pt), and sizes below 1 are raised to 1. If the family is refused with an
    /// ArgumentException, the generic sans serif family is used, cached under the requested key.
    /// </summary>
    private Font GetFont(RunStyle s)
    {
      float size = s.Size;
      if (s.Sub || s.Sup) size = size * 0.75f;
      string key = s.Family + "|" + size + "|" + (int)s.FontStyle;
      Font f;
      if (!_fonts.TryGetValue(key, out f))
      {
        try { f = new Font(s.Family, Math.Max(1f, size), s.FontStyle); }
        catch (ArgumentException) { f = new Font(FontFamily.GenericSansSerif, Math.Max(1f, size), s.FontStyle); }
        _fonts[key] = f;
      }
      return f;
    }

    private Dictionary<Font, Dictionary<string, float>> _widths = new Dictionary<Font, Dictionary<string, float>>();

    /// <summary>Width of a run of text; words are measured once per font.</summary>
    private float Measure(string s, Font f)
    {
      if (s.Length == 0) return 0;
      Dictionary<string, float> d;
      if (!_widths.TryGetValue(f, out d)) _widths[f] = d = new Dictionary<string, float>();
      float w;
      if (!d.TryGetValue(s, out w))
      {
        w = _mg.MeasureString(s, f, 100000, Typo).Width;
        // Each font's cache holds at most 50000 entries; past that, widths are measured every time
        // and not stored.
        if (d.Count < 50000) d[s] = w;
      }
      return w;
    }

    /// <summary>The x of each character edge of a word: the characters' own widths, scaled to the word's.</summary>
    private float[] CharEdges(string text, Font f, float width)
    {
      float[] x = new float[text.Length + 1];
      for (int c = 0; c < text.Length; c++) x[c + 1] = x[c] + Measure(text[c].ToString(), f);
      // The single-character widths don't add up to the whole word's width, so they are scaled.
      // For example, characters summing to 30 in a word measured at 27 give k = 0.9, and the last
      // edge lands exactly on the width.
      float k = x[text.Length] > 0 ? width / x[text.Length] : 1;
      for (int c = 1; c <= text.Length; c++) x[c] *= k;
      return x;
    }

    #region Styles

    /// <summary>
    /// Splits the style attribute on ';' and each part at its first ':', trimming both sides. Names
    /// ignore case, parts without a name are dropped, and a later duplicate wins.
    /// </summary>
    internal static Dictionary<string, string> ParseStyle(HtmlNode e)
    {
      Dictionary<string, string> d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
      string st = e.GetAttributeValue("style", "");
      foreach (string part in st.Split(';'))
      {
        int c = part.IndexOf(':');
        if (c > 0) d[part.Substring(0, c).Trim()] = part.Substring(c + 1).Trim();
      }
      return d;
    }

    /// <summary>
    /// Writes the properties back as "name: value; ..." in dictionary order; an empty dictionary
    /// removes the attribute.
    /// </summary>
    internal static void WriteStyle(HtmlNode e, Dictionary<string, string> d)
    {
      if (d.Count == 0) { e.Attributes.Remove("style"); return; }
      e.SetAttributeValue("style", string.Join("; ", d.Select(kv => kv.Key + ": " + kv.Value)));
    }

    /// <summary>
    /// Accepts #rgb (expanded, so #f80 becomes #ff8800), rgb()/rgba() by their first three numbers,
    /// and otherwise names and hex through ColorTranslator. Anything unparsable gives Color.Empty,
    /// which callers treat as no colour.
    /// </summary>
    internal static Color ParseColor(string s)
    {
      if (string.IsNullOrEmpty(s)) return Color.Empty;
      s = s.Trim();
      try
      {
        if (s.StartsWith("#") && s.Length == 4)
          s = "#" + s[1] + s[1] + s[2] + s[2] + s[3] + s[3];
        if (s.StartsWith("rgb", StringComparison.OrdinalIgnoreCase))
        {
          string[] p = s.Substring(s.IndexOf('(') + 1).TrimEnd(')').Split(',');
          return Color.FromArgb(int.Parse(p[0].Trim()), int.Parse(p[1].Trim()), int.Parse(p[2].Trim()));
        }
        return ColorTranslator.FromHtml(s);
      }
      catch (Exception) { return Color.Empty; }
    }

    /// <summary>
    /// Writes lowercase #rrggbb; alpha is dropped.
    /// </summary>
    internal static string ColorToHtml(Color c)
    {
      return "#" + c.R.ToString("x2") + c.G.ToString("x2") + c.B.ToString("x2");
    }

    /// <summary>
    /// Point sizes for font sizes 1 to 7, and for h1 to h6.
    /// </summary>
    private static readonly float[] FontSizes = { 7.5f, 10f, 12f, 13.5f, 18f, 24f, 36f };
    private static readonly float[] HeadingSizes = { 24f, 18f, 14f, 12f, 10f, 8f };

    /// <summary>
    /// Returns points. pt is taken as is, px is times 0.75 (16px gives 12 pt), and em and % are
    /// relative to the parent (1.5em at 10 pt gives 15). Keywords map to fixed sizes, and anything
    /// else returns the parent size.
    /// </summary>
    internal static float ParseFontSize(string v, float parent)
    {
      v = v.Trim().ToLowerInvariant();
      float f;
      if (v.EndsWith("pt") && float.TryParse(v.Substring(0, v.Length - 2), NumberStyles.Float, CultureInfo.InvariantCulture, out f)) return f;
      if (v.EndsWith("px") && float.TryParse(v.Substring(0, v.Length - 2), NumberStyles.Float, CultureInfo.InvariantCulture, out f)) return f * 0.75f;
      if (v.EndsWith("em") && float.TryParse(v.Substring(0, v.Length - 2), NumberStyles.Float, CultureInfo.InvariantCulture, out f)) return f * parent;
      if (v.EndsWith("%") && float.TryParse(v.Substring(0, v.Length - 1), NumberStyles.Float, CultureInfo.InvariantCulture, out f)) return f * parent / 100f;
      switch (v)
      {
        case "xx-small": return 7f; case "x-small": return 7.5f; case "small": return 10f; case "medium": return 12f;
        case "large": return 13.5f; case "x-large": return 18f; case "xx-large": return 24f;
      }
      return parent;
    }

    /// <summary>The style an element gives its content.</summary>
    internal static RunStyle StyleFor(HtmlNode e, RunStyle parent)
    {
      RunStyle s = parent.Copy();
      // The background is not inherited: only an element whose own style sets one gets a non-empty
      // Back.
      s.Back = Color.Empty;
      switch (e.Name)
      {
        case "b": case "strong": case "th": s.Bold = true; break;
        case "i": case "em": case "cite": case "var": s.Italic = true; break;
        case "u": case "ins": s.Underline = true; break;
        case "s": case "strike": case "del": s.Strike = true; break;
        case "sub": s.Sub = true; s.Sup = false; break;
        case "sup": s.Sup = true; s.Sub = false; break;
        case "code": case "tt": case "kbd": case "samp": s.Family = "Courier New"; break;
        case "pre": s.Family = "Courier New"; s.Pre = true; break;
        case "a": if (e.Attributes["href"] != null) { s.Underline = true; s.Fore = Color.Blue; } break;
        case "font":
          string face = e.GetAttributeValue("face", "");
          if (face.Length > 0) s.Family = face.Split(',')[0].Trim().Trim('\'', '"');
          string size = e.GetAttributeValue("size", "");
          int n;
          if (size.Length > 0)
          {
            // A signed size is relative to size 3 and clamped to 1..7 ("+2" becomes 18 pt); an
            // unsigned one is clamped to 1..7 ("5" becomes 18 pt).
            if (size.StartsWith("+") || size.StartsWith("-")) { if (int.TryParse(size, out n)) s.Size = FontSizes[Math.Max(0, Math.Min(6, 2 + n))]; }
            else if (int.TryParse(size, out n)) s.Size = FontSizes[Math.Max(1, Math.Min(7, n)) - 1];
          }
          Color fc = ParseColor(e.GetAttributeValue("color", ""));
          if (!fc.IsEmpty) s.Fore = fc;
          break;
        default:
          if (e.Name.Length == 2 && e.Name[0] == 'h' && e.Name[1] >= '1' && e.Name[1] <= '6')
          { s.Bold = true; s.Size = HeadingSizes[e.Name[1] - '1']; }
          break;
      }
      // Inline CSS is applied after the tag's defaults, so it wins: <b style="font-weight:normal">
      // is not bold. font-size is relative to the parent's size, not the tag's.
      Dictionary<string, string> st = ParseStyle(e);
      string v;
      if (st.TryGetValue("font-family", out v)) s.Family = v.Split(',')[0].Trim().Trim('\'', '"');
      if (st.TryGetValue("font-size", out v)) s.Size = ParseFontSize(v, parent.Size);
      if (st.TryGetValue("font-weight", out v)) s.Bold = v == "bold" || v == "bolder" || v == "700" || v == "800" || v == "900";
      if (st.TryGetValue("font-style", out v)) s.Italic = v == "italic" || v == "oblique";
      // text-decoration sets both flags, so "none" removes a link's underline too.
      if (st.TryGetValue("text-decoration", out v)) { s.Underline = v.Contains("underline"); s.Strike = v.Contains("line-through"); }
      if (st.TryGetValue("color", out v)) { Color c = ParseColor(v); if (!c.IsEmpty) s.Fore = c; }
      // The background shorthand is parsed as a single colour, so a value with anything besides a
      // colour gives Empty.
      if (st.TryGetValue("background-color", out v) || st.TryGetValue("background", out v)) s.Back = ParseColor(v);
      return s;
    }

    /// <summary>
    /// text-align from the style comes first, then the center tag, then the align attribute; an
    /// empty result lays out as left.
    /// </summary>
    private static string AlignOf(HtmlNode block)
    {
      Dictionary<string, string> st = ParseStyle(block);
      string v;
      if (st.TryGetValue("text-align", out v)) return v.ToLowerInvariant();
      if (block.Name == "center") return "center";
      return block.GetAttributeValue("align", "").ToLowerInvariant();
    }

    #endregion

    #region Layout

    /// <summary>
    /// The usable width is the client width (600 before the control is sized) less 20 px and the
    /// scroll bar, with a minimum of 100. Layout starts at x 10, y 8, from a root style taken from
    /// the compose font and colour, which the body's text attribute can override. Ten pixels are
    /// added below the content for the scroll height.
    /// </summary>
    internal void EnsureLayout()
    {
      int width = Math.Max(100, (ClientSize.Width > 0 ? ClientSize.Width : 600) - 20 - SystemInformation.VerticalScrollBarWidth);
      if (_layoutValid && width == _layoutWidth) return;
      if (_doc == null) ParseInto("");
      if (_mg == null) _mg = Graphics.FromImage(_measureBmp);
      _layoutWidth = width;
      _frags.Clear(); _boxes.Clear(); _stops.Clear(); _stopsOf.Clear();
      List<HtmlNode> texts = Texts;
      RunStyle root = new RunStyle();
      Font df = _compose.DefaultFont;
      if (df != null) { root.Family = df.Name; root.Size = df.SizeInPoints; }
      root.Fore = _compose.ForeColor.IsEmpty ? Color.Black : _compose.ForeColor;
      HtmlNode body = Body;
      float y = 8;
      if (body != null)
      {
        RunStyle bs = StyleFor(body, root);
        Color fg = ParseColor(body.GetAttributeValue("text", ""));
        if (!fg.IsEmpty) bs.Fore = fg;
        LayoutBlock(body, 10, width, ref y, bs);
      }
      _docHeight = y + 10;
      // Stops are grouped only once all are placed, so each node's list stays in layout order.
      foreach (Stop s in _stops)
      {
        List<Stop> l;
        if (!_stopsOf.TryGetValue(s.Node, out l)) _stopsOf[s.Node] = l = new List<Stop>();
        l.Add(s);
      }
      _layoutValid = true;
      AutoScrollMinSize = new Size(0, (int)_docHeight);
    }

    /// <summary>Lays out the children of a block element from y on; inline runs are gathered into lines.</summary>
    private void LayoutBlock(HtmlNode block, float x, float width, ref float y, RunStyle style, string alignOverride = null)
    {
      List<Atom> atoms = new List<Atom>();
      // Starting with lastSpace true drops a block's leading white space; it is set again after
      // each child block.
      bool lastSpace = true;
      string align = alignOverride ?? AlignOf(block);
      // Counts only li children, so ol numbers run 1, 2, 3 in order and other blocks in between
      // don't advance them.
      int item = 0;
      foreach (HtmlNode c in block.ChildNodes)
      {
        if (c.NodeType == HtmlNodeType.Element && IsBlock(c))
        {
          // Pending inline content becomes its own lines before the child block starts.
          FlushLine(atoms, x, width, ref y, align); lastSpace = true;
          if (c.Name == "li") item++;
          LayoutChildBlock(c, x, width, ref y, style, block, item);
        }
        else
          CollectInline(c, style, atoms, ref lastSpace);
      }
      FlushLine(atoms, x, width, ref y, align);
    }

    /// <summary>
    /// Places one block child at the current y. hr and table are handled on their own. Other blocks
    /// get a margin above and below (0.9 × size for p, lists, pre, dl and blockquote, 0.6 for
    /// headings, so a 12 pt p gets 10.8), a left indent (30 for lists, blockquote and dd), a list
    /// marker, a background box and borders. Content sits 2 px inside the indent and 2 px short of
    /// the right edge.
    /// </summary>
    private void LayoutChildBlock(HtmlNode c, float x, float width, ref float y, RunStyle style, HtmlNode parent, int item)
    {
      if (HiddenTags.Contains(c.Name)) return;
      RunStyle s = StyleFor(c, style);
      Dictionary<string, string> css = ParseStyle(c);
      float top = y;
      float margin = 0;
      switch (c.Name)
      {
        case "hr":
          y += 6;
          _boxes.Add(new Box { R = new RectangleF(x, y, width, 2), Border = Color.Gray, Line = true, Node = c });
          y += 8;
          return;
        case "table":
          LayoutTable(c, x, width, ref y, s);
          return;
        case "p": case "ul": case "ol": case "pre": case "dl":
          margin = s.Size * 0.9f; break;
        case "blockquote": margin = s.Size * 0.9f; break;
        default:
          if (c.Name.Length == 2 && c.Name[0] == 'h' && char.IsDigit(c.Name[1])) margin = s.Size * 0.6f;
          break;
      }
      float indent = 0;
      if (c.Name == "ul" || c.Name == "ol" || c.Name == "blockquote" || c.Name == "dd") indent = 30;
      string ml;
      // padding-left is read only when margin-left is absent; values that don't parse as numbers
      // once "px" is removed, such as "2em", add nothing.
      if (css.TryGetValue("margin-left", out ml) || css.TryGetValue("padding-left", out ml))
      {
        float f;
        if (float.TryParse(ml.Replace("px", "").Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out f)) indent += f;
      }
      y += margin;
      float startY = y;
      if (c.Name == "li")
      {
        // The marker is the item number plus a period inside ol, and a bullet otherwise; it goes
        // in the 18 px left of x, inside the parent list's indent.
        string label = parent != null && parent.Name == "ol" ? item + "." : "\u2022";
        Font f = GetFont(s);
        _boxes.Add(new Box { R = new RectangleF(x - 18, y, 18, f.GetHeight()), Label = label, Bullet = true, Node = c, Border = s.Fore });
      }
      Color bg = s.Back;
      // The background's height is known only after the content is laid out, so its box is
      // inserted at this index, before the content's boxes, and is drawn beneath them.
      int bgIndex = _boxes.Count;
      LayoutBlock(c, x + indent + 2, width - indent - 4, ref y, s);
      if (!bg.IsEmpty)
        _boxes.Insert(bgIndex, new Box { R = new RectangleF(x + indent, startY, width - indent, y - startY), Fill = bg, Node = c });
      // borders from the style
      string[] sides = { "border-top", "border-bottom", "border-left", "border-right" };
      bool any = false;
      bool[] has = new bool[4];
      string all;
      // Any border value not starting with "none" turns on all four sides. Width, style and colour
      // are not read: the sides are black lines just outside the content.
      bool allSet = css.TryGetValue("border", out all) && !all.StartsWith("none");
      for (int i = 0; i < 4; i++)
      {
        string v;
        has[i] = allSet || (css.TryGetValue(sides[i], out v) && !v.StartsWith("none"));
        any |= has[i];
      }
      if (any)
      {
        float l = x + indent, r = x + width, t = startY - 1, b = y + 1;
        if (has[0]) _boxes.Add(new Box { R = new RectangleF(l, t, r - l, 0), Border = Color.Black, Line = true });
        if (has[1]) _boxes.Add(new Box { R = new RectangleF(l, b, r - l, 0), Border = Color.Black, Line = true });
        if (has[2]) _boxes.Add(new Box { R = new RectangleF(l, t, 0, b - t), Border = Color.Black, Line = true });
        if (has[3]) _boxes.Add(new Box { R = new RectangleF(r, t, 0, b - t), Border = Color.Black, Line = true });
      }
      y += margin;
    }

    /// <summary>
    /// Turns an inline node into atoms and recurses into inline elements with their style. Outside
    /// pre, white space collapses across nodes through lastSpace; inside pre it is kept and each
    /// newline becomes a Break. br gives a Break, img and input give boxes, and hidden tags are
    /// skipped.
    /// </summary>
    private void CollectInline(HtmlNode n, RunStyle style, List<Atom> atoms, ref bool lastSpace)
    {
      if (n.NodeType == HtmlNodeType.Text)
      {
        if (!IsContentText(n)) return;
        string raw = TextOf(n);
        Font f = GetFont(style);
        if (raw.Length == 0)
        {
          // Even an empty text node gets a zero-width atom at offset 0, so the caret can be placed
          // in it.
          atoms.Add(new Atom { Node = n, Text = "", Raw = new List<int> { 0 }, Style = style, Font = f, W = 0, H = f.GetHeight(), Placeholder = true });
          return;
        }
        // collapse white space; one atom per word with its trailing space
        Atom cur = null;
        for (int i = 0; i < raw.Length; i++)
        {
          char ch = raw[i];
          if (style.Pre && ch == '\n')
          {
            if (cur != null) { cur.Raw.Add(i); atoms.Add(cur); cur = null; }
            atoms.Add(new Atom { Break = true, Node = n, H = f.GetHeight(), Style = style, Font = f });
            continue;
          }
          bool ws = ch == ' ' || ch == '\t' || ch == '\r' || ch == '\n';
          if (ws && !style.Pre)
          {
            // White space right after a space (or at the start of the block) is dropped, and its
            // offsets get no stop.
            if (lastSpace) continue;
            ch = ' ';
          }
          if (cur == null) cur = new Atom { Node = n, Text = "", Raw = new List<int>(), Style = style, Font = f };
          cur.Text += ch;
          cur.Raw.Add(i);
          lastSpace = ws && !style.Pre;
          // White space ends the word here in pre too, so every space is a place a line may wrap.
          if (ws)
          {
            cur.Raw.Add(i + 1);
            cur.Space = true;
            atoms.Add(cur);
            cur = null;
          }
        }
        // A final word gets the end offset raw.Length. A node made only of dropped white space
        // still gets a placeholder at its end, so " " after a space gives Raw {1}.
        if (cur != null) { cur.Raw.Add(raw.Length); atoms.Add(cur); }
        else if (atoms.Count == 0 || atoms[atoms.Count - 1].Node != n)
          atoms.Add(new Atom { Node = n, Text = "", Raw = new List<int> { raw.Length }, Style = style, Font = f, Placeholder = true, H = f.GetHeight() });
        return;
      }
      if (n.NodeType != HtmlNodeType.Element || HiddenTags.Contains(n.Name)) return;
      if (n.Name == "br")
      {
        Font f = GetFont(style);
        atoms.Add(new Atom { Break = true, Node = n, H = f.GetHeight(), Style = style, Font = f });
        lastSpace = true;
        return;
      }
      if (n.Name == "img" || n.Name == "input")
      {
        float w, h;
        Image img = n.Name == "img" ? LoadImage(n.GetAttributeValue("src", "")) : null;
        // The size comes from the attributes, then the loaded image, then 40×40 for an img without
        // an image or 80×20 for an input.
        w = n.GetAttributeValue("width", img != null ? img.Width : (n.Name == "img" ? 40 : 80));
        h = n.GetAttributeValue("height", img != null ? img.Height : (n.Name == "img" ? 40 : 20));
        atoms.Add(new Atom { Img = n, ImgW = w, ImgH = h, W = w + 2, H = h + 2, Style = style });
        lastSpace = false;
        return;
      }
      RunStyle s = StyleFor(n, style);
      foreach (HtmlNode c in n.ChildNodes)
      {
        if (IsBlock(c)) { lastSpace = true; continue; }  // a block in an inline element: drawn as text only
        CollectInline(c, s, atoms, ref lastSpace);
      }
    }

    private Image LoadImage(string src)
    {
      if (string.IsNullOrEmpty(src)) return null;
      Image img;
      if (_images.TryGetValue(src, out img)) return img;
      img = null;
      try
      {
        string path = src;
        if (path.StartsWith("file:///")) path = Uri.UnescapeDataString(path.Substring(8));
        if (!path.StartsWith("http:") && !path.StartsWith("https:"))
        {
          path = path.Replace('\\', '/');
          if (!Path.IsPathRooted(path))
          {
            string dir = BaseDirectory();
            if (dir != null) path = Path.Combine(dir, Uri.UnescapeDataString(path));
          }
          if (File.Exists(path)) img = Image.FromFile(path);
        }
      }
      catch (Exception) { img = null; }
      _images[src] = img;
      return img;
    }

    /// <summary>The folder relative paths of the page are read against (a base element, or the file's folder).</summary>
    internal string BaseDirectory()
    {
      if (_doc != null)
      {
        HtmlNode b = _doc.DocumentNode.SelectSingleNode("//base[@href]");
        if (b != null)
        {
          string h = b.GetAttributeValue("href", "").Replace('\\', '/').TrimEnd('/');
          if (h.StartsWith("file:///")) h = h.Substring(7);
          // A base that isn't an existing folder falls back to the file's own folder.
          if (Directory.Exists(h)) return h;
        }
      }
      if (!string.IsNullOrEmpty(FileName))
      {
        try { return Path.GetDirectoryName(Path.GetFullPath(FileName)); } catch (Exception) { }
      }
      return null;
    }

    /// <summary>
    /// Wraps the gathered atoms greedily into lines from y, adds each line's height to y, and
    /// empties the list. Text atoms are measured here, 1.15 × the font's line height tall. The
    /// first atom of a line is always taken even when too wide, so the loop always advances. Atoms
    /// sit on the line's bottom edge; sup is raised by 30% and sub lowered by 20% of the atom
    /// height.
    /// </summary>
    private void FlushLine(List<Atom> atoms, float x, float width, ref float y, string align)
    {
      if (atoms.Count == 0) return;
      // measure
      foreach (Atom a in atoms)
        if (a.Img == null && !a.Break)
        {
          a.W = Measure(a.Text, a.Font);
          a.H = a.Font.GetHeight() * 1.15f;
        }
      int i = 0;
      while (i < atoms.Count)
      {
        float lineW = 0, lineH = 0;
        int j = i;
        while (j < atoms.Count)
        {
          Atom a = atoms[j];
          if (a.Break) { lineH = Math.Max(lineH, a.H); j++; break; }
          float w = a.W;
          // The trailing space isn't counted when testing the fit but is counted in lineW. With
          // width 100, lineW 80, and "word " at 24 with a 4 px space: 80 + 20 = 100 fits, and
          // lineW becomes 104.
          if (a.Space && a.Text.Length > 0) w -= Measure(" ", a.Font);
          if (j > i && lineW + w > width) break;
          lineW += a.W;
          lineH = Math.Max(lineH, a.H);
          j++;
        }
        // A line whose atoms have no height is given 14 px.
        if (lineH == 0) lineH = 14;
        float used = 0;
        for (int k = i; k < j; k++) if (!atoms[k].Break) used += atoms[k].W;
        float lx = x;
        if (align == "center") lx = x + Math.Max(0, (width - used) / 2);
        else if (align == "right") lx = x + Math.Max(0, width - used);
        for (int k = i; k < j; k++)
        {
          Atom a = atoms[k];
          if (a.Break) continue;
          if (a.Img != null)
          {
            Image im = a.Img.Name == "img" ? LoadImage(a.Img.GetAttributeValue("src", "")) : null;
            // The image is drawn 1 px inside its atom's margin, on the line's bottom edge.
            _boxes.Add(new Box { R = new RectangleF(lx + 1, y + lineH - a.H + 1, a.ImgW, a.ImgH), Border = Color.Gray, Node = a.Img, Image = im });
            lx += a.W;
            continue;
          }
          float fy = y + lineH - a.H;
          if (a.Style.Sup) fy -= a.H * 0.3f;
          if (a.Style.Sub) fy += a.H * 0.2f;
          Frag fr = new Frag { Node = a.Node, Text = a.Text, Raw = a.Raw.ToArray(), Font = a.Font, Fore = a.Style.Fore, Back = a.Style.Back, X = lx, Y = fy, W = a.W, H = a.H };
          fr.CharX = CharEdges(a.Text, a.Font, a.W);
          _frags.Add(fr);
          // One stop per raw offset, the end one included; all use the line's top and height, not
          // the fragment's.
          for (int c = 0; c < fr.Raw.Length; c++)
            AddStop(new Stop { Node = a.Node, Offset = fr.Raw[c], X = lx + fr.CharX[Math.Min(c, a.Text.Length)], Y = y, H = lineH });
          lx += a.W;
        }
        y += lineH;
        i = j;
      }
      atoms.Clear();
    }

    /// <summary>
    /// When a stop repeats the previous node and offset, it replaces it. In "ab cd", "ab " ends at
    /// offset 3 and "cd" starts there, so offset 3 maps to the start of "cd", even when "cd" wraps
    /// to the next line.
    /// </summary>
    private void AddStop(Stop s)
    {
      if (_stops.Count > 0)
      {
        Stop last = _stops[_stops.Count - 1];
        if (last.Node == s.Node && last.Offset == s.Offset) { _stops[_stops.Count - 1] = s; return; }
      }
      _stops.Add(s);
    }

    #endregion

    #region Hit testing

    /// <summary>
    /// Returns the last stop at or before the offset, which needs each node's stops in rising
    /// order. An offset before the first stop, such as one inside dropped leading space, gets the
    /// first stop; a node with no stops gets null.
    /// </summary>
    internal Stop StopFor(TextPos p)
    {
      EnsureLayout();
      List<Stop> l;
      if (p.Node == null || !_stopsOf.TryGetValue(p.Node, out l) || l.Count == 0) return null;
      Stop best = l[0];
      foreach (Stop s in l) if (s.Offset <= p.Offset) best = s;
      return best;
    }

    internal TextPos HitTest(PointF pt)
    {
      EnsureLayout();
      Stop best = null;
      float bd = float.MaxValue;
      foreach (Stop s in _stops)
      {
        // A point inside the line's band has dy 0. Weighting dy by 1000 picks the nearest line
        // first and then the nearest x in it; ties keep the earlier stop.
        float dy = pt.Y < s.Y ? s.Y - pt.Y : (pt.Y > s.Y + s.H ? pt.Y - (s.Y + s.H) : 0);
        float d = dy * 1000 + Math.Abs(pt.X - s.X);
        if (d < bd) { bd = d; best = s; }
      }
      return best == null ? new TextPos() : new TextPos(best.Node, best.Offset);
    }

    internal HtmlNode HitImage(PointF pt)
    {
      EnsureLayout();
      foreach (Box b in _boxes)
        if (b.Node != null && b.Node.Name == "img" && b.R.Contains(pt)) return b.Node;
      return null;
    }

    #endregion
  }
}
