using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using HtmlAgilityPack;

namespace quavitra
{
  public partial class HtmlEditorControl
  {
    private List<HtmlNode> _selectedCells;

    private void LayoutTable(HtmlNode table, float x, float width, ref float y, RunStyle style) { LayoutBlock(table, x, width, ref y, style); }

    public bool IsSelectionTable() { return false; }
    public HtmlNode GetCellElement(bool inSelection) { return null; }
    public HtmlTableElement GetTableElement() { return null; }
    public int SelectedCellsCount() { return 0; }
    public void InsertTable(HtmlTableProperty p) { }
    public HtmlTableProperty GetTableProperties(HtmlNode table) { return new HtmlTableProperty(true); }
    public void ModifyTable(HtmlTableProperty p) { }
    public HtmlTableCellProperty GetTableCellProperties() { return new HtmlTableCellProperty(true); }
    public void ModifyCells(HtmlTableCellProperty p) { }
    public void InsertColumn(bool right) { }
    public void InsertRow(bool above) { }
    public void InsertCell(bool left) { }
    public void InsertTableCaption(string caption) { }
    public void DeleteRows() { }
    public void DeleteColumns() { }
    public void DeleteCells() { }
    public void DeleteCaption() { }
    public void DeleteTable() { }
    public void SelectTable() { }
    public void SelectRow() { }
    public void SelectColumn() { }
    public void SelectCell() { }
    public void SplitCells() { }
    public void MergeCells() { }
  }
}
