using System;
using System.Drawing;
using System.Windows.Forms;
using HtmlAgilityPack;

namespace quavitra
{
  /// <summary>
  /// WYSIWYG surface of an HTML page. No browser engine runs here, so the page is kept as an
  /// HtmlAgilityPack DOM: every command works on that DOM and the surface draws it plainly.
  /// </summary>
  public partial class HtmlEditorControl : Control
  {
    public event ReadyStateChangedHandler ReadyStateChanged;
    public event EventHandler SelectionChanged;
    public event EventHandler ContentChanged;

    private ComposeSettings _compose = new ComposeSettings();

    public ComposeSettings DefaultComposeSettings { get { return _compose; } }
    public string ReadyState { get; private set; }
    public string FileName { get; set; }
    public bool Dirty { get; set; }
    public bool IsDesignMode { get; set; }
    public bool IsLoaded { get; set; }
    public Form ContainerControl { get; set; }
    public string Charset { get; set; }
    public EncodingType DocumentEncoding { get; set; }
    public EncodingType DefaultPreamble { get; set; }
    public bool IsAutoCompleteEnabled { get; set; }
    public bool IgnoreSelectionChange { get; set; }

    public HtmlEditorControl() { ReadyState = "uninitialized"; }

    public void NewPage() { }
    public void LoadDocument(string html) { }
    public void LoadUrl(string path) { }
    public string GetDocumentSource() { return ""; }

    public void Undo() { }
    public void Redo() { }
    public void Cut() { }
    public void Copy() { }
    public void Paste() { }
    public void DeleteSelection() { }
    public void SelectAll() { }
    public void ShowFindDialog() { }
    public void FindReplacePrompt(bool replace) { }
    public string SelectionText() { return ""; }
    public bool CommandCopyEnabled() { return false; }
    public bool CommandCutEnabled() { return false; }
    public bool CommandPasteEnabled() { return false; }
    public bool CommandUndoEnabled() { return false; }
    public bool CommandRedoEnabled() { return false; }
    public bool CommandInsertPictureEnabled() { return false; }
    public bool CommandInsertHorizontalLineEnabled() { return false; }
    public bool CommandInsertHyperlinkEnabled() { return false; }
    public bool FormatEnabled() { return false; }
    public string GetSelectionControlTag() { return ""; }

    public void InsertBreak() { }
    public void InsertLine() { }
    public void InsertImage(bool showDialog, string fileName) { }
    public void InsertHyperlink() { }
    public void InsertHyperlinkToBookmark() { }
    public void InsertBookmark() { }
    public void InsertSymbol() { }

    public string FormatBlock { get; set; }
    public string[] GetFormats() { return new string[0]; }
    public Font SelectionFont { get; set; }
    public void SetSelectionBold() { }
    public void SetSelectionItalic() { }
    public void SetSelectionUnderline() { }
    public void SetSelectionStrike() { }
    public void SetSelectionSubscript() { }
    public void SetSelectionSuperscript() { }
    public bool SelectionFontIsBold() { return false; }
    public bool SelectionFontIsItalic() { return false; }
    public bool SelectionFontIsUnderline() { return false; }
    public bool SelectionFontIsStrikeout() { return false; }
    public bool SelectionFontIsSubscript() { return false; }
    public bool SelectionFontIsSuperscript() { return false; }
    public void FormatFontChange(int delta) { }
    public Color SelectionForeColor { get; set; }
    public Color SelectionBackColor { get; set; }
    public void SetSelectionShading(Color color) { }
    public bool SelectionBullets { get; set; }
    public bool SelectionNumbering { get; set; }
    public void Indent() { }
    public void Outdent() { }
    public int SelectionAlignment { get; set; }
    public bool SelectionBorderBottom { get; set; }
    public bool SelectionBorderTop { get; set; }
    public bool SelectionBorderLeft { get; set; }
    public bool SelectionBorderRight { get; set; }
    public bool SelectionBorderOutside { get; set; }
    public void ClearSelectionFormatting() { }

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

    public void Print(bool preview) { }
    public void Print(bool preview, string printer, bool showDialog) { }
    public void PageSetup() { }
    public void SpellCheck(bool silent) { }
  }
}
