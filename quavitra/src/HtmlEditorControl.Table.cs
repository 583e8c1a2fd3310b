/*
 * Models an HTML table as a grid of slots, lays it out as positioned fragments and boxes, and
 * edits its rows, columns, cells, caption and attributes at the caret. TableGrid.Build maps each
 * td or th to the grid places it covers after colspan and rowspan. Many commands rebuild that grid
 * and then change the DOM through HtmlAgilityPack, growing or shrinking spans so the grid stays
 * rectangular. Structural edits run inside TableChange, which restores the caret and clears the
 * cell selection that the Select commands keep in _selectedCells. Property edits run inside
 * ChangeKeepingSelection. LayoutTable lays every cell out at a cell-local top first and shifts it
 * down once the row heights are known.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using HtmlAgilityPack;

namespace quavitra
{
  /// <summary>Table commands on the DOM at the caret, and the drawing of tables as grids.</summary>
  public partial class HtmlEditorControl
  {
    /// <summary>
    /// Cells chosen by SelectCells, kept so SelectedCells returns exactly those cells rather than
    /// every cell the text range touches; TableChange sets it back to null, and readers filter out
    /// cells no longer in the document.
    /// </summary>
    private List<HtmlNode> _selectedCells;

    #region Grid

    /// <summary>A table's cells placed on a grid: each slot names the cell covering it (colspan/rowspan).</summary>
    internal class TableGrid
    {
      /// <summary>
      /// The tr elements in document order, whether they sit directly under the table or one level
      /// down in thead, tbody or tfoot; the grid row index is the index into this list.
      /// </summary>
      public List<HtmlNode> Rows = new List<HtmlNode>();
      /// <summary>
      /// Slots[r][c] is the cell covering that grid place; inner lists can differ in length and can
      /// hold null where a row has no cell, so read through At.
      /// </summary>
      public List<List<HtmlNode>> Slots = new List<List<HtmlNode>>();
      /// <summary>
      /// Only cells that start a grid area are keys, so a spanning cell appears once; Area and the
      /// row-move code look cells up here.
      /// </summary>
      public Dictionary<HtmlNode, Point> Origin = new Dictionary<HtmlNode, Point>();  // X col, Y row
      /// <summary>
      /// Length of the longest slot row, which also counts columns reached only by colspans.
      /// </summary>
      public int Columns;

      /// <summary>
      /// Returns null for any place off the grid, including past the end of a short row, so callers
      /// can probe neighbours such as row at-1 or column at-1 without bounds checks.
      /// </summary>
      public HtmlNode At(int r, int c)
      {
        if (r < 0 || r >= Slots.Count || c < 0 || c >= Slots[r].Count) return null;
        return Slots[r][c];
      }

      /// <summary>
      /// A missing attribute gives 1, and the value is clamped to 1..1000, so a zero, negative or
      /// huge span never makes a loop run zero times or run away.
      /// </summary>
      public static int Span(HtmlNode cell, string attr)
      {
        int n = cell.GetAttributeValue(attr, 1);
        return Math.Max(1, Math.Min(n, 1000));
      }

      /// <summary>
      /// Places cells row by row, left to right, skipping places already filled by rowspans from
      /// rows above. For example, with A rowspan=2 and B in row 0 and C in row 1, A fills (0,0) and
      /// (1,0), B goes to (1,0) as column 1, and C starts at column 1 of row 1 because column 0
      /// holds A.
      /// </summary>
      public static TableGrid Build(HtmlNode table)
      {
        TableGrid g = new TableGrid();
        foreach (HtmlNode c in table.ChildNodes)
        {
          if (c.Name == "tr") g.Rows.Add(c);
          else if (c.Name == "thead" || c.Name == "tbody" || c.Name == "tfoot")
            foreach (HtmlNode r in c.ChildNodes) if (r.Name == "tr") g.Rows.Add(r);
        }
        for (int r = 0; r < g.Rows.Count; r++)
        {
          while (g.Slots.Count <= r) g.Slots.Add(new List<HtmlNode>());
          int col = 0;
          foreach (HtmlNode cell in g.Rows[r].ChildNodes.Where(x => x.Name == "td" || x.Name == "th"))
          {
            while (col < g.Slots[r].Count && g.Slots[r][col] != null) col++;
            // Rowspan is cut at the last row so a cell never creates slot rows past the table;
            // Area applies the same cut, so both agree on a cell's height.
            int cs = Span(cell, "colspan"), rs = Math.Min(Span(cell, "rowspan"), g.Rows.Count - r);
            g.Origin[cell] = new Point(col, r);
            for (int i = r; i < r + rs; i++)
            {
              while (g.Slots.Count <= i) g.Slots.Add(new List<HtmlNode>());
              for (int j = col; j < col + cs; j++)
              {
                while (g.Slots[i].Count <= j) g.Slots[i].Add(null);
                g.Slots[i][j] = cell;
              }
            }
            // The next cell starts right after this one; the while loop above then also skips any
            // places taken by cells from earlier rows.
            col += cs;
          }
        }
        // An empty table (no rows) gives 0 columns; layout and commands treat that case
        // separately.
        g.Columns = g.Slots.Count == 0 ? 0 : g.Slots.Max(s => s.Count);
        return g;
      }

      /// <summary>
      /// The cell's grid rectangle: X and Y are column and row, Width the colspan, Height the
      /// rowspan cut at the last row. The Dictionary indexer throws if the cell is not an origin
      /// key of this grid, so pass only cells of this table.
      /// </summary>
      public Rectangle Area(HtmlNode cell)
      {
        Point o = Origin[cell];
        return new Rectangle(o.X, o.Y, Span(cell, "colspan"), Math.Min(Span(cell, "rowspan"), Rows.Count - o.Y));
      }
    }

    /// <summary>
    /// A span of 1 or less removes the attribute instead of writing it, so 1 stays the unwritten
    /// default and a span decremented to 0 also leaves the cell unspanned.
    /// </summary>
    private static void SetSpan(HtmlNode cell, string attr, int n)
    {
      if (n <= 1) cell.Attributes.Remove(attr); else cell.SetAttributeValue(attr, n.ToString(CultureInfo.InvariantCulture));
    }

    #endregion

    #region Layout

    /// <summary>
    /// Lays out the caption, then every cell at an equal column width, sizes rows from cell
    /// heights, shifts each cell's output into its row, and finally inserts the table's own box. It
    /// advances y past the table plus a 4-unit margin.
    /// </summary>
    private void LayoutTable(HtmlNode table, float x, float width, ref float y, RunStyle style)
    {
      // The attribute defaults (border 0, cellpadding 1, cellspacing 2) are the same as the ones
      // GetTableProperties reports.
      int border = table.GetAttributeValue("border", 0);
      int pad = table.GetAttributeValue("cellpadding", 1);
      int space = table.GetAttributeValue("cellspacing", 2);
      float tw = width;
      string w = table.GetAttributeValue("width", "");
      float f;
      // A percentage is taken of the available width and capped at 100; a plain or px number is
      // capped at the available width. Any other value, such as an empty string, keeps the full
      // width.
      if (w.EndsWith("%") && float.TryParse(w.TrimEnd('%'), NumberStyles.Float, CultureInfo.InvariantCulture, out f)) tw = width * Math.Min(100, f) / 100f;
      else if (float.TryParse(w.Replace("px", ""), NumberStyles.Float, CultureInfo.InvariantCulture, out f)) tw = Math.Min(width, f);
      string align = table.GetAttributeValue("align", "").ToLowerInvariant();
      // Centre or right alignment shifts the table within the available width; any other value
      // keeps it at the left.
      if (align == "center") x += (width - tw) / 2; else if (align == "right") x += width - tw;
      HtmlNode caption = table.ChildNodes.FirstOrDefault(c => c.Name == "caption");
      y += 4;
      if (caption != null) LayoutBlockAligned(caption, x, tw, ref y, StyleFor(caption, style), "center");
      TableGrid g = TableGrid.Build(table);
      float top = y;
      Color tableBg = ParseColor(table.GetAttributeValue("bgcolor", ""));
      Color borderColor = ParseColor(table.GetAttributeValue("bordercolor", ""));
      if (borderColor.IsEmpty) borderColor = Color.Gray;
      // Remembers where the table's own box belongs in _boxes, so it can be inserted before all
      // its cell boxes once its height is known.
      int tableBoxIndex = _boxes.Count;
      int cols = Math.Max(1, g.Columns);
      // Columns share what is left after cellspacing on cols+1 gaps and the border on both sides.
      // For example, tw=400, space=2, 3 columns and border 1 give (400-8-2)/3 = 130 per column.
      float colW = (tw - space * (cols + 1) - 2 * border) / cols;
      var cellItems = new List<Tuple<HtmlNode, int[], float>>();
      foreach (HtmlNode cell in g.Origin.Keys.ToList())
      {
        Rectangle a = g.Area(cell);
        float cx = x + border + space + a.X * (colW + space);
        // A spanning cell also covers the spacing between its columns: colspan 2 with colW 130 and
        // space 2 gives 262.
        float cw = a.Width * colW + (a.Width - 1) * space;
        // Counts of fragments, boxes and stops before this cell is laid out, so the ranges this
        // cell adds can be shifted by its row's y later.
        int[] start = { _frags.Count, _boxes.Count, _stops.Count };
        RunStyle cs = StyleFor(cell, style);
        // Cells are laid out in cell-local coordinates, starting below the padding plus a 1-unit
        // inset; the row's y is added afterwards.
        float cy = pad + 1;
        string calign = AlignOf(cell);
        // A th without its own alignment is centred; a td without one passes an empty alignment.
        if (calign.Length == 0 && cell.Name == "th") calign = "center";
        // The content width is never below 10, so a narrow column still leaves room for text.
        LayoutBlockAligned(cell, cx + pad + 1, Math.Max(10, cw - 2 * pad - 2), ref cy, cs, calign);
        cy += pad + 1;
        Color bg = ParseColor(cell.GetAttributeValue("bgcolor", ""));
        if (bg.IsEmpty) bg = cs.Back;
        Color bc = ParseColor(cell.GetAttributeValue("bordercolor", ""));
        // Inserted at the cell's first box index so the cell background comes before its content
        // in _boxes. With no table border the cells still get a light grey outline; with a border,
        // the cell's own bordercolor wins over the table's.
        _boxes.Insert(start[1], new Box { R = new RectangleF(cx, 0, cw, cy), Fill = bg, Node = cell,
          Border = border > 0 ? (bc.IsEmpty ? borderColor : bc) : Color.LightGray });
        // The int array holds the start and end of the fragment, box and stop ranges for this
        // cell. The box range starts with the cell box, and Item3 is the cell's natural height.
        cellItems.Add(Tuple.Create(cell, new[] { start[0], _frags.Count, start[1], _boxes.Count, start[2], _stops.Count }, cy));
      }
      // row heights
      float[] rowH = new float[g.Rows.Count];
      // First pass: only cells one row tall set row heights, each row taking its tallest such
      // cell.
      foreach (var ci in cellItems)
      {
        Rectangle a = g.Area(ci.Item1);
        if (a.Height == 1) rowH[a.Y] = Math.Max(rowH[a.Y], ci.Item3);
      }
      // Second pass: a spanning cell taller than its rows plus the spacing between them gives all
      // the shortfall to its last row. For example, rows of 20 and 20 with space 2 sum to 42, so a
      // 60-high cell makes the second row 38.
      foreach (var ci in cellItems)
      {
        Rectangle a = g.Area(ci.Item1);
        if (a.Height <= 1) continue;
        float sum = 0;
        for (int r = a.Y; r < a.Bottom; r++) sum += rowH[r] + (r > a.Y ? space : 0);
        if (sum < ci.Item3) rowH[a.Bottom - 1] += ci.Item3 - sum;
      }
      float[] rowY = new float[g.Rows.Count + 1];
      rowY[0] = top + border + space;
      // A row still at 0 height, such as a row covered only by a cell spanning from above, gets
      // 16. rowY[r+1] is the top of the next row, so rowY[r+1]-space is where row r ends.
      for (int r = 0; r < g.Rows.Count; r++) { if (rowH[r] == 0) rowH[r] = 16; rowY[r + 1] = rowY[r] + rowH[r] + space; }
      foreach (var ci in cellItems)
      {
        Rectangle a = g.Area(ci.Item1);
        float dy = rowY[a.Y];
        int[] ix = ci.Item2;
        // Moves every fragment, box and stop this cell produced down to the top of the cell's
        // first row.
        for (int i = ix[0]; i < ix[1]; i++) _frags[i].Y += dy;
        for (int i = ix[2]; i < ix[3]; i++) { RectangleF r = _boxes[i].R; r.Y += dy; _boxes[i].R = r; }
        for (int i = ix[4]; i < ix[5]; i++) _stops[i].Y += dy;
        Box cb = _boxes[ix[2]];
        RectangleF rr = cb.R;
        // Stretches the cell box to the full height of all its rows and the spacing between them,
        // so cells in one row end level.
        rr.Height = rowY[a.Bottom] - space - rowY[a.Y];
        cb.R = rr;
      }
      float bottom = rowY[g.Rows.Count] + border;
      // With no rows the table still gets a 16-unit box instead of collapsing to its borders.
      if (g.Rows.Count == 0) bottom = top + 16;
      // Inserted at the index saved before the cells, after the cell loop has already fixed the
      // cell boxes' positions through their own indices.
      _boxes.Insert(tableBoxIndex, new Box { R = new RectangleF(x, top, tw, bottom - top), Fill = tableBg, Node = table,
        Border = border > 0 ? borderColor : Color.Empty, BorderWidth = Math.Max(1, border) });
      y = bottom + 4;
    }

    /// <summary>
    /// An alignment set on the block itself wins: the fallback is passed only when the block has
    /// none, otherwise null is passed.
    /// </summary>
    private void LayoutBlockAligned(HtmlNode block, float x, float width, ref float y, RunStyle style, string align)
    {
      LayoutBlock(block, x, width, ref y, style, AlignOf(block).Length > 0 ? null : align);
    }

    #endregion

    #region State

    /// <summary>
    /// A selected table element wins. Otherwise the table is looked up from the caret's cell, or
    /// from the caret node when the caret is not in a cell; with no caret there is no table.
    /// </summary>
    private HtmlNode CurrentTable()
    {
      if (_selectedElement != null && _selectedElement.Name == "table") return _selectedElement;
      if (_caret.IsEmpty) return null;
      HtmlNode cell = CellOf(_caret.Node);
      return Ancestor(cell ?? _caret.Node, "table");
    }

    public bool IsSelectionTable() { return CurrentTable() != null; }

    /// <summary>The cell at the caret, null outside a table.</summary>
    public HtmlNode GetCellElement(bool inSelection)
    {
      // The flag is not used; the result depends only on the caret.
      return _caret.IsEmpty ? null : CellOf(_caret.Node);
    }

    public HtmlTableElement GetTableElement()
    {
      HtmlNode t = CurrentTable();
      return t == null ? null : new HtmlTableElement(t);
    }

    /// <summary>The cells the selection covers (cells picked by Select Row/Column/Cell, or touched by a selection); 0 for a caret.</summary>
    internal List<HtmlNode> SelectedCells()
    {
      // Cells removed from the document since they were picked are dropped here, so the list can
      // go stale without harm.
      if (_selectedCells != null) return _selectedCells.Where(c => IsAncestor(_doc.DocumentNode, c)).ToList();
      if (!HasSelection) return new List<HtmlNode>();
      // Otherwise these are the distinct cells holding any text node between the selection ends,
      // which can include cells of more than one table.
      return TextsBetween(SelStart, SelEnd).Select(CellOf).Where(c => c != null).Distinct().ToList();
    }

    public int SelectedCellsCount() { return SelectedCells().Count; }

    /// <summary>
    /// Commands act on the selected cells, and on the caret's cell alone when nothing is selected.
    /// </summary>
    private List<HtmlNode> TargetCells()
    {
      List<HtmlNode> l = SelectedCells();
      if (l.Count == 0) { HtmlNode c = GetCellElement(true); if (c != null) l.Add(c); }
      return l;
    }

    #endregion

    #region Table and properties

    private HtmlNode NewCell(string name = "td")
    {
      HtmlNode td = _doc.CreateElement(name);
      return td;
    }

    /// <summary>
    /// An empty or null value removes the attribute, so clearing a property in a dialog clears the
    /// markup too.
    /// </summary>
    internal static void SetOrRemove(HtmlNode n, string attr, string value)
    {
      if (string.IsNullOrEmpty(value)) n.Attributes.Remove(attr); else n.SetAttributeValue(attr, value);
    }

    private static string AlignName(TableCellHorizontalAlignOption a)
    {
      // Default maps to null, which SetOrRemove turns into removing the attribute; the other
      // options become their lower-case names.
      return a == TableCellHorizontalAlignOption.Default ? null : a.ToString().ToLowerInvariant();
    }

    private static TableCellHorizontalAlignOption ParseHAlign(string s)
    {
      // Any other value, including null and empty, reads as Default.
      switch ((s ?? "").ToLowerInvariant())
      {
        case "left": return TableCellHorizontalAlignOption.Left;
        case "center": return TableCellHorizontalAlignOption.Center;
        case "right": return TableCellHorizontalAlignOption.Right;
      }
      return TableCellHorizontalAlignOption.Default;
    }

    private void ApplyTableAttributes(HtmlNode table, HtmlTableProperty p)
    {
      table.SetAttributeValue("border", p.BorderSize.ToString(CultureInfo.InvariantCulture));
      table.SetAttributeValue("cellpadding", p.CellPadding.ToString(CultureInfo.InvariantCulture));
      table.SetAttributeValue("cellspacing", p.CellSpacing.ToString(CultureInfo.InvariantCulture));
      // A width of 0 means no width attribute; otherwise the number is written with % for Percent
      // and bare for pixels.
      SetOrRemove(table, "width", p.TableWidth == 0 ? null : p.TableWidth + (p.TableWidthMeasurement == MeasurementOption.Percent ? "%" : ""));
      SetOrRemove(table, "align", AlignName(p.TableAlignment));
      SetOrRemove(table, "bgcolor", p.BackgroundColor.IsEmpty ? null : ColorToHtml(p.BackgroundColor));
      SetOrRemove(table, "bordercolor", p.BorderColor.IsEmpty ? null : ColorToHtml(p.BorderColor));
      HtmlNode cap = table.ChildNodes.FirstOrDefault(c => c.Name == "caption");
      if (string.IsNullOrEmpty(p.CaptionText))
      {
        if (cap != null) cap.Remove();
      }
      else
      {
        if (cap == null) { cap = _doc.CreateElement("caption"); table.PrependChild(cap); }
        // The caption is rewritten only when its text differs, so markup inside an unchanged
        // caption stays.
        if (cap.InnerText != p.CaptionText)
        {
          cap.RemoveAllChildren();
          cap.AppendChild(_doc.CreateTextNode(p.CaptionText));
        }
        SetOrRemove(cap, "align", AlignName(p.CaptionAlignment));
        SetOrRemove(cap, "valign", p.CaptionLocation == TableCaptionLocation.Default ? null : p.CaptionLocation.ToString().ToLowerInvariant());
      }
    }

    /// <summary>Inserts a table of the given rows and columns at the caret; the caret goes to its first cell.</summary>
    public void InsertTable(HtmlTableProperty p)
    {
      // Does nothing without a caret, since InsertElementAtCaret needs a place to insert.
      if (_caret.IsEmpty) return;
      HtmlNode table = _doc.CreateElement("table");
      ApplyTableAttributes(table, p);
      HtmlNode body = _doc.CreateElement("tbody");
      table.AppendChild(body);
      // Fewer than one row or column still gives a 1-by-1 table.
      for (int r = 0; r < Math.Max(1, (int)p.TableRows); r++)
      {
        HtmlNode tr = _doc.CreateElement("tr");
        for (int c = 0; c < Math.Max(1, (int)p.TableColumns); c++) tr.AppendChild(NewCell());
        body.AppendChild(tr);
      }
      InsertElementAtCaret(table, true);
      DomChanged();
      // Moves the caret to the first text node inside one of the new table's cells, if there is
      // one.
      HtmlNode first = Texts.FirstOrDefault(t => IsAncestor(table, t) && CellOf(t) != null);
      if (first != null) { _anchor = _caret = new TextPos(first, 0); OnSelectionMoved(); }
    }

    public HtmlTableProperty GetTableProperties(HtmlNode table)
    {
      // Without a table this returns the freshly constructed properties unchanged.
      HtmlTableProperty p = new HtmlTableProperty(true);
      table = table ?? CurrentTable();
      if (table == null) return p;
      TableGrid g = TableGrid.Build(table);
      // Values are clamped to 0..255 because the property fields are bytes; rows and columns come
      // from the grid, so spans are counted.
      p.BorderSize = (byte)Math.Min(255, Math.Max(0, table.GetAttributeValue("border", 0)));
      p.CellPadding = (byte)Math.Min(255, Math.Max(0, table.GetAttributeValue("cellpadding", 1)));
      p.CellSpacing = (byte)Math.Min(255, Math.Max(0, table.GetAttributeValue("cellspacing", 2)));
      p.TableRows = (byte)Math.Min(255, g.Rows.Count);
      p.TableColumns = (byte)Math.Min(255, g.Columns);
      string w = table.GetAttributeValue("width", "");
      ushort wv;
      p.TableWidthMeasurement = w.EndsWith("%") ? MeasurementOption.Percent : MeasurementOption.Pixel;
      // The width is parsed as a whole number after % and px are stripped. A value that does not
      // parse, such as a decimal or an empty string, gives 0, which ApplyTableAttributes writes
      // back as no width.
      p.TableWidth = ushort.TryParse(w.TrimEnd('%').Replace("px", ""), out wv) ? wv : (ushort)0;
      p.TableAlignment = ParseHAlign(table.GetAttributeValue("align", ""));
      p.BackgroundColor = ParseColor(table.GetAttributeValue("bgcolor", ""));
      p.BorderColor = ParseColor(table.GetAttributeValue("bordercolor", ""));
      HtmlNode cap = table.ChildNodes.FirstOrDefault(c => c.Name == "caption");
      if (cap != null)
      {
        p.CaptionText = HtmlEntity.DeEntitize(cap.InnerText).Trim();
        p.CaptionAlignment = ParseHAlign(cap.GetAttributeValue("align", ""));
        string v = cap.GetAttributeValue("valign", "").ToLowerInvariant();
        p.CaptionLocation = v == "top" ? TableCaptionLocation.Top : v == "bottom" ? TableCaptionLocation.Bottom : TableCaptionLocation.Default;
      }
      return p;
    }

    /// <summary>Applies the dialog's properties; rows and columns are added or taken away at the end.</summary>
    public void ModifyTable(HtmlTableProperty p)
    {
      HtmlNode table = CurrentTable();
      if (table == null) return;
      // Applies attributes, then grows or shrinks rows, then columns; the grid is rebuilt between
      // the steps because each one changes it.
      ChangeKeepingSelection(() =>
      {
        ApplyTableAttributes(table, p);
        TableGrid g = TableGrid.Build(table);
        int rows = Math.Max(1, (int)p.TableRows), cols = Math.Max(1, (int)p.TableColumns);
        // New rows go into the same parent as the last row, such as a tbody; a table without rows
        // gets them directly.
        HtmlNode holder = g.Rows.Count > 0 ? g.Rows[g.Rows.Count - 1].ParentNode : table;
        for (int r = g.Rows.Count; r < rows; r++)
        {
          HtmlNode tr = _doc.CreateElement("tr");
          // New rows get the table's current column count, at least 1, before columns are adjusted
          // below.
          for (int c = 0; c < Math.Max(1, g.Columns); c++) tr.AppendChild(NewCell());
          holder.AppendChild(tr);
        }
        // Rows are removed from the bottom one at a time, so the indices of rows still to go stay
        // valid; at least one row is kept, so RemoveRows never deletes the table here.
        for (int r = g.Rows.Count - 1; r >= rows; r--) RemoveRows(table, r, r);
        g = TableGrid.Build(table);
        // Each added column goes past the current last column, read from a fresh grid every time.
        for (int c = g.Columns; c < cols; c++) InsertColumnAt(table, TableGrid.Build(table).Columns);
        // Removing grid columns cols..end also trims colspans that reach into them.
        if (g.Columns > cols) RemoveColumns(table, cols, g.Columns - 1);
      });
    }

    public HtmlTableCellProperty GetTableCellProperties()
    {
      HtmlTableCellProperty p = new HtmlTableCellProperty(true);
      HtmlNode cell = GetCellElement(true);
      if (cell == null) return p;
      p.HorizontalAlignment = ParseHAlign(cell.GetAttributeValue("align", ""));
      switch (cell.GetAttributeValue("valign", "").ToLowerInvariant())
      {
        case "top": p.VerticalAlignment = TableCellVerticalAlignOption.Top; break;
        case "middle": p.VerticalAlignment = TableCellVerticalAlignOption.Middle; break;
        case "bottom": p.VerticalAlignment = TableCellVerticalAlignOption.Bottom; break;
      }
      ushort v;
      string w = cell.GetAttributeValue("width", ""), h = cell.GetAttributeValue("height", "");
      // An empty width reads as Percent with value 0; a value without % reads as pixels.
      p.TableCellWidthMeasurement = w.EndsWith("%") || w.Length == 0 ? MeasurementOption.Percent : MeasurementOption.Pixel;
      p.CellWidth = ushort.TryParse(w.TrimEnd('%').Replace("px", ""), out v) ? v : (ushort)0;
      p.TableCellHeightMeasurement = h.EndsWith("%") || h.Length == 0 ? MeasurementOption.Percent : MeasurementOption.Pixel;
      p.CellHeight = ushort.TryParse(h.TrimEnd('%').Replace("px", ""), out v) ? v : (ushort)0;
      p.BackgroundColor = ParseColor(cell.GetAttributeValue("bgcolor", ""));
      p.BorderColor = ParseColor(cell.GetAttributeValue("bordercolor", ""));
      p.NoWrap = cell.Attributes["nowrap"] != null;
      return p;
    }

    public void ModifyCells(HtmlTableCellProperty p)
    {
      List<HtmlNode> cells = TargetCells();
      if (cells.Count == 0) return;
      ChangeKeepingSelection(() =>
      {
        foreach (HtmlNode cell in cells)
        {
          SetOrRemove(cell, "align", AlignName(p.HorizontalAlignment));
          SetOrRemove(cell, "valign", p.VerticalAlignment == TableCellVerticalAlignOption.Default ? null : p.VerticalAlignment.ToString().ToLowerInvariant());
          SetOrRemove(cell, "width", p.CellWidth == 0 ? null : p.CellWidth + (p.TableCellWidthMeasurement == MeasurementOption.Percent ? "%" : ""));
          SetOrRemove(cell, "height", p.CellHeight == 0 ? null : p.CellHeight + (p.TableCellHeightMeasurement == MeasurementOption.Percent ? "%" : ""));
          SetOrRemove(cell, "bgcolor", p.BackgroundColor.IsEmpty ? null : ColorToHtml(p.BackgroundColor));
          SetOrRemove(cell, "bordercolor", p.BorderColor.IsEmpty ? null : ColorToHtml(p.BorderColor));
          // nowrap is written as a flag attribute; any NoWrap value other than true removes it.
          if (p.NoWrap == true) cell.SetAttributeValue("nowrap", "nowrap"); else cell.Attributes.Remove("nowrap");
        }
      });
    }

    #endregion

    #region Rows, columns, cells

    /// <summary>Runs a table change; the caret goes back to its character place, or into the table when its text is gone.</summary>
    private void TableChange(HtmlNode table, Action change)
    {
      BeginChange();
      // Global offsets are taken before the change because TextPos values can point at removed
      // nodes afterwards.
      int a = ToGlobal(_anchor), c = ToGlobal(_caret);
      HtmlNode caretNode = _caret.Node;
      HtmlNode parent = table.ParentNode;
      HtmlNode next = table.NextSibling;
      change();
      DomChanged();
      // Cell and element selections are cleared because the change can remove or reshape the cells
      // they name.
      _selectedCells = null;
      _selectedElement = null;
      if (caretNode != null && IsAncestor(_doc.DocumentNode, caretNode) && IndexOf(caretNode) >= 0)
        _anchor = _caret = new TextPos(caretNode, Math.Min(_caret.Offset, TextOf(caretNode).Length));
      else
      {
        HtmlNode t = IsAncestor(_doc.DocumentNode, table) ? Texts.FirstOrDefault(x => IsAncestor(table, x)) : null;
        if (t != null) _anchor = _caret = new TextPos(t, 0);
        else _anchor = _caret = FromGlobal(Math.Min(a, c));
      }
      EndChange();
    }

    /// <summary>Inserts a row above the first or below the last row of the caret's cell; cells spanning across the new row grow instead.</summary>
    public void InsertRow(bool above)
    {
      HtmlNode cell = GetCellElement(true), table = CurrentTable();
      if (cell == null) return;
      TableChange(table, () =>
      {
        TableGrid g = TableGrid.Build(table);
        Rectangle a = g.Area(cell);
        // Above: the new row takes the cell's first row index. Below: it takes the index after the
        // cell's last row.
        int at = above ? a.Y : a.Bottom;          // index of the new row
        HtmlNode tr = _doc.CreateElement("tr");
        HashSet<HtmlNode> grown = new HashSet<HtmlNode>();
        for (int col = 0; col < g.Columns; col++)
        {
          HtmlNode over = at > 0 ? g.At(at - 1, col) : null;
          // A cell covering both the row before and the row at the insertion point spans across
          // it. It grows by one row once, and the new row gets no cell in those columns. For
          // example, A with rowspan 2 in rows 0-1, inserting at 1, becomes rowspan 3.
          if (over != null && at < g.Rows.Count && g.At(at, col) == over)
          {
            if (grown.Add(over)) SetSpan(over, "rowspan", TableGrid.Span(over, "rowspan") + 1);
            continue;
          }
          tr.AppendChild(NewCell());
        }
        // Inserted before the row now at that index, keeping it in that row's section; at the end
        // it goes after the last row.
        if (at < g.Rows.Count) g.Rows[at].ParentNode.InsertBefore(tr, g.Rows[at]);
        else g.Rows[g.Rows.Count - 1].ParentNode.InsertAfter(tr, g.Rows[g.Rows.Count - 1]);
      });
    }

    public void InsertColumn(bool right)
    {
      HtmlNode cell = GetCellElement(true), table = CurrentTable();
      if (cell == null) return;
      TableChange(table, () =>
      {
        TableGrid g = TableGrid.Build(table);
        Rectangle a = g.Area(cell);
        // The new column goes on the cell's right edge or on its left edge, so a spanning cell is
        // passed over as a whole.
        InsertColumnAt(table, right ? a.Right : a.X);
      });
    }

    /// <summary>
    /// Inserts a column so that it stands at grid column at: in each row a new cell goes before the
    /// first cell of that row starting at or after it; a cell with a colspan across it grows instead.
    /// </summary>
    internal void InsertColumnAt(HtmlNode table, int at)
    {
      TableGrid g = TableGrid.Build(table);
      HashSet<HtmlNode> grown = new HashSet<HtmlNode>();
      for (int r = 0; r < g.Rows.Count; r++)
      {
        HtmlNode left = at > 0 ? g.At(r, at - 1) : null;
        // A cell covering columns at-1 and at in this row grows one column instead; the set makes
        // a cell spanning several rows grow only once.
        if (left != null && g.At(r, at) == left)
        {
          if (grown.Add(left)) SetSpan(left, "colspan", TableGrid.Span(left, "colspan") + 1);
          continue;
        }
        // The new cell goes before the first cell in DOM order whose area starts at or after the
        // insertion column, or at the row's end.
        HtmlNode before = g.Rows[r].ChildNodes.FirstOrDefault(c => (c.Name == "td" || c.Name == "th") && g.Origin[c].X >= at);
        HtmlNode td = NewCell();
        if (before != null) g.Rows[r].InsertBefore(td, before); else g.Rows[r].AppendChild(td);
      }
    }

    public void InsertCell(bool left)
    {
      HtmlNode cell = GetCellElement(true), table = CurrentTable();
      if (cell == null) return;
      TableChange(table, () =>
      {
        // Only the caret's row gets a new cell of the same tag; no spans change, so that row grows
        // one column longer.
        HtmlNode td = NewCell(cell.Name);
        if (left) cell.ParentNode.InsertBefore(td, cell); else cell.ParentNode.InsertAfter(td, cell);
      });
    }

    public void InsertTableCaption(string caption)
    {
      HtmlNode table = CurrentTable();
      // Does nothing when the table already has a caption.
      if (table == null || table.ChildNodes.Any(c => c.Name == "caption")) return;
      TableChange(table, () =>
      {
        HtmlNode cap = _doc.CreateElement("caption");
        cap.AppendChild(_doc.CreateTextNode(caption ?? ""));
        table.PrependChild(cap);
      });
    }

    /// <summary>
    /// Removes grid rows r0..r1: cells starting there that reach below move down into the next
    /// row with a smaller rowspan; cells from above that reach into them shrink. No row left: the table goes.
    /// </summary>
    internal void RemoveRows(HtmlNode table, int r0, int r1)
    {
      TableGrid g = TableGrid.Build(table);
      // The count is not used below.
      int count = r1 - r0 + 1;
      HashSet<HtmlNode> done = new HashSet<HtmlNode>();
      for (int r = r0; r <= r1; r++)
        for (int c = 0; c < g.Columns; c++)
        {
          HtmlNode cell = g.At(r, c);
          if (cell == null || !done.Add(cell)) continue;
          Rectangle a = g.Area(cell);
          // keep is the number of the cell's rows outside r0..r1. For example, a cell in rows 1-3
          // losing row 2 keeps 3-(3-2) = 2.
          int keep = a.Height - (Math.Min(a.Bottom, r1 + 1) - Math.Max(a.Y, r0));
          if (keep <= 0) continue;                 // removed with its row
          SetSpan(cell, "rowspan", keep);
          // A cell that starts in a removed row but reaches past r1 must move into row r1+1, which
          // exists because the cell's area ends inside the table.
          if (a.Y >= r0)
          {
            // starts in a removed row: move it down into the first kept row
            HtmlNode target = g.Rows[r1 + 1];
            // Placed before the first cell in that row whose area starts to the right, which keeps
            // the row's left-to-right order.
            HtmlNode before = target.ChildNodes.FirstOrDefault(x => (x.Name == "td" || x.Name == "th") && g.Origin[x].X > a.X);
            cell.Remove();
            if (before != null) target.InsertBefore(cell, before); else target.AppendChild(cell);
          }
        }
      // Rows go bottom-up so the indices in g.Rows stay valid during removal.
      for (int r = r1; r >= r0; r--) g.Rows[r].Remove();
      if (TableGrid.Build(table).Rows.Count == 0) table.Remove();
    }

    /// <summary>Removes grid columns c0..c1: cells wider than the range lose those columns, the others go; empty rows and an empty table go too.</summary>
    internal void RemoveColumns(HtmlNode table, int c0, int c1)
    {
      TableGrid g = TableGrid.Build(table);
      HashSet<HtmlNode> done = new HashSet<HtmlNode>();
      for (int r = 0; r < g.Rows.Count; r++)
        for (int c = c0; c <= c1; c++)
        {
          HtmlNode cell = g.At(r, c);
          if (cell == null || !done.Add(cell)) continue;
          Rectangle a = g.Area(cell);
          // keep is the cell's width outside c0..c1. For example, colspan 3 at columns 1-3,
          // removing columns 2..5, keeps 3-(4-2) = 1; a cell fully inside the range is removed.
          int keep = a.Width - (Math.Min(a.Right, c1 + 1) - Math.Max(a.X, c0));
          if (keep <= 0) cell.Remove(); else SetSpan(cell, "colspan", keep);
        }
      // A row whose cells were all inside the range is now empty; it is removed, and rowspans from
      // above that reached into it shrink.
      RemoveEmptyRows(table);
    }

    /// <summary>Rows left without cells go; cells reaching over them lose that row of span.</summary>
    private void RemoveEmptyRows(HtmlNode table)
    {
      TableGrid g = TableGrid.Build(table);
      // Walks bottom-up using one grid built before any change, so indices of rows not yet visited
      // stay valid. Spans are decremented from their current attribute, so a cell reaching over
      // two empty rows loses two.
      for (int r = g.Rows.Count - 1; r >= 0; r--)
      {
        if (g.Rows[r].ChildNodes.Any(x => x.Name == "td" || x.Name == "th")) continue;
        // Slots of an empty row hold only cells spanning into it from above; each counts once.
        foreach (HtmlNode cell in (g.Slots.Count > r ? g.Slots[r] : new List<HtmlNode>()).Where(x => x != null).Distinct())
          SetSpan(cell, "rowspan", TableGrid.Span(cell, "rowspan") - 1);
        g.Rows[r].Remove();
      }
      if (TableGrid.Build(table).Rows.Count == 0) table.Remove();
    }

    /// <summary>
    /// The smallest grid rectangle covering the given cells. Cells not in this grid, such as those
    /// of another table, are skipped; with none found the result is Rectangle.Empty.
    /// </summary>
    private Rectangle SelectedArea(TableGrid g, List<HtmlNode> cells)
    {
      Rectangle area = Rectangle.Empty;
      foreach (HtmlNode c in cells)
      {
        if (!g.Origin.ContainsKey(c)) continue;
        Rectangle a = g.Area(c);
        area = area.IsEmpty ? a : Rectangle.Union(area, a);
      }
      return area;
    }

    public void DeleteRows()
    {
      HtmlNode table = CurrentTable();
      List<HtmlNode> cells = TargetCells();
      if (table == null || cells.Count == 0) return;
      TableChange(table, () =>
      {
        // The grid rows of every target cell's area are removed together, including rows reached
        // only by a rowspan.
        Rectangle a = SelectedArea(TableGrid.Build(table), cells);
        RemoveRows(table, a.Y, a.Bottom - 1);
      });
    }

    public void DeleteColumns()
    {
      HtmlNode table = CurrentTable();
      List<HtmlNode> cells = TargetCells();
      if (table == null || cells.Count == 0) return;
      TableChange(table, () =>
      {
        Rectangle a = SelectedArea(TableGrid.Build(table), cells);
        RemoveColumns(table, a.X, a.Right - 1);
      });
    }

    public void DeleteCells()
    {
      HtmlNode table = CurrentTable();
      List<HtmlNode> cells = TargetCells();
      if (table == null || cells.Count == 0) return;
      TableChange(table, () =>
      {
        // Cells are removed without adjusting spans, so later cells in the same row move left.
        foreach (HtmlNode c in cells) c.Remove();
        RemoveEmptyRows(table);
      });
    }

    public void DeleteCaption()
    {
      HtmlNode table = CurrentTable();
      HtmlNode cap = table == null ? null : table.ChildNodes.FirstOrDefault(c => c.Name == "caption");
      if (cap == null) return;
      TableChange(table, () => cap.Remove());
    }

    public void DeleteTable()
    {
      HtmlNode table = CurrentTable();
      if (table == null) return;
      TableChange(table, () =>
      {
        HtmlNode t = _doc.CreateTextNode("");
        // The table is replaced by an empty text node rather than simply removed; TableChange then
        // puts the caret back by global offset.
        table.ParentNode.ReplaceChild(t, table);
      });
    }

    #endregion

    #region Select

    private void SelectCells(List<HtmlNode> cells)
    {
      // Anchor goes to the start of the first text inside the chosen cells and caret to the end of
      // the last, in document order. Cells with no text node do not count, and with none at all
      // nothing changes.
      List<HtmlNode> texts = Texts.Where(t => cells.Contains(CellOf(t))).ToList();
      if (texts.Count == 0) return;
      HtmlNode last = texts[texts.Count - 1];
      _anchor = new TextPos(texts[0], 0);
      _caret = new TextPos(last, TextOf(last).Length);
      _selectedElement = null;
      // Stored so commands act on exactly these cells, even if the text range between anchor and
      // caret passes through other cells.
      _selectedCells = cells;
      OnSelectionMoved();
    }

    public void SelectTable()
    {
      HtmlNode table = CurrentTable();
      if (table == null) return;
      SelectCells(TableGrid.Build(table).Origin.Keys.ToList());
    }

    public void SelectRow()
    {
      HtmlNode cell = GetCellElement(true);
      if (cell == null) return;
      // Takes the cells of the caret's DOM row, so cells spanning into it from a row above are not
      // included.
      SelectCells(cell.ParentNode.ChildNodes.Where(c => c.Name == "td" || c.Name == "th").ToList());
    }

    public void SelectColumn()
    {
      HtmlNode cell = GetCellElement(true), table = CurrentTable();
      if (cell == null) return;
      TableGrid g = TableGrid.Build(table);
      Rectangle a = g.Area(cell);
      List<HtmlNode> cells = new List<HtmlNode>();
      for (int r = 0; r < g.Rows.Count; r++)
        for (int c = a.X; c < a.Right; c++) { HtmlNode x = g.At(r, c); if (x != null && !cells.Contains(x)) cells.Add(x); }
      SelectCells(cells);
    }

    public void SelectCell()
    {
      HtmlNode cell = GetCellElement(true);
      if (cell == null) return;
      SelectCells(new List<HtmlNode> { cell });
    }

    #endregion

    #region Split and merge

    /// <summary>
    /// A cell with a colspan or rowspan is split back into single cells; a single cell is split in
    /// two side by side (the other cells of its column grow by a colspan).
    /// </summary>
    public void SplitCells()
    {
      HtmlNode cell = GetCellElement(true), table = CurrentTable();
      if (cell == null) return;
      TableChange(table, () =>
      {
        TableGrid g = TableGrid.Build(table);
        Rectangle a = g.Area(cell);
        if (a.Width == 1 && a.Height == 1)
        {
          // Splitting a single cell adds a grid column: the cells covering its column in other
          // rows each grow one colspan, counted once. For example, in a 2x2 table splitting (0,0)
          // gives row 0 three cells and makes the cell below span 2.
          HashSet<HtmlNode> grown = new HashSet<HtmlNode> { cell };
          for (int r = 0; r < g.Rows.Count; r++)
          {
            HtmlNode x = g.At(r, a.X);
            if (x != null && grown.Add(x)) SetSpan(x, "colspan", TableGrid.Span(x, "colspan") + 1);
          }
          cell.ParentNode.InsertAfter(NewCell(cell.Name), cell);
          return;
        }
        // A spanning cell becomes 1x1 and is refilled with new cells of the same tag: colspan-1
        // after it in its own row, and colspan new cells in each other row it covered.
        SetSpan(cell, "colspan", 1);
        SetSpan(cell, "rowspan", 1);
        for (int i = 1; i < a.Width; i++) cell.ParentNode.InsertAfter(NewCell(cell.Name), cell);
        for (int r = a.Y + 1; r < a.Bottom; r++)
        {
          HtmlNode tr = g.Rows[r];
          // Fills the places the cell vacated in a lower row by inserting before the first cell
          // whose area starts to its right.
          HtmlNode before = tr.ChildNodes.FirstOrDefault(x => (x.Name == "td" || x.Name == "th") && g.Origin[x].X > a.X);
          for (int i = 0; i < a.Width; i++)
          {
            HtmlNode td = NewCell(cell.Name);
            if (before != null) tr.InsertBefore(td, before); else tr.AppendChild(td);
          }
        }
      });
    }

    /// <summary>
    /// The selected cells become their top-left one, spanning the rectangle they cover; the others'
    /// contents are moved into it. Rows left empty go.
    /// </summary>
    public void MergeCells()
    {
      HtmlNode table = CurrentTable();
      List<HtmlNode> cells = SelectedCells();
      // Needs at least two selected cells; the caret's cell alone is not enough.
      if (table == null || cells.Count < 2) return;
      TableChange(table, () =>
      {
        TableGrid g = TableGrid.Build(table);
        Rectangle area = SelectedArea(g, cells);
        // the rectangle must hold whole cells
        bool grew = true;
        while (grew)
        {
          grew = false;
          for (int r = area.Y; r < area.Bottom; r++)
            for (int c = area.X; c < area.Right; c++)
            {
              HtmlNode x = g.At(r, c);
              if (x == null) continue;
              Rectangle u = Rectangle.Union(area, g.Area(x));
              if (u != area) { area = u; grew = true; }
            }
        }
        // The kept cell is the one at the area's top-left place; after the growth above, any cell
        // there must start at that place.
        HtmlNode keep = g.At(area.Y, area.X);
        List<HtmlNode> all = new List<HtmlNode>();
        for (int r = area.Y; r < area.Bottom; r++)
          for (int c = area.X; c < area.Right; c++) { HtmlNode x = g.At(r, c); if (x != null && !all.Contains(x)) all.Add(x); }
        foreach (HtmlNode x in all)
        {
          if (x == keep) continue;
          if (!IsEmptyElement(x))
          {
            // Contents are joined with a br when both cells have content, so text from different
            // cells stays on separate lines.
            if (!IsEmptyElement(keep)) keep.AppendChild(_doc.CreateElement("br"));
            foreach (HtmlNode ch in x.ChildNodes.ToList()) { ch.Remove(); keep.AppendChild(ch); }
          }
          x.Remove();
        }
        SetSpan(keep, "colspan", area.Width);
        SetSpan(keep, "rowspan", area.Height);
        // Merging whole rows leaves rows with no cells; removing them also shortens the merged
        // cell's rowspan. For example, merging a full 2x2 table ends as one cell with colspan 2
        // and no rowspan.
        RemoveEmptyRows(table);
      });
    }

    #endregion
  }
}
