/*
 * Connects the editor window's menus and toolbar to an HTML design surface (htmlEditorControl) and
 * a Scintilla code viewer (HtmlCodeViewer). Click handlers send each command to whichever view
 * CurrentViewMode selects, and most then call UpdateSelectionCommandsState so buttons and check
 * marks follow the new selection. DropDownOpening handlers recompute Enabled and Checked just
 * before a menu shows, querying the design surface each time instead of keeping flags. Save and
 * Save As in Design mode first serialize the design document, tidy it and copy it into the code
 * viewer. The fields hold cached block-format names, a file name that overrides the caption, and
 * the page's doctype.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Security.Principal;
using System.IO;

using quavitra;
using lorbetec;
using ScintillaNet;

namespace HtmlEditor
{
    public partial class Editor : System.Windows.Forms.Form
    {
        /// <summary>
        /// Four block-format names, one for each style menu item and combo entry. The array starts
        /// as four nulls, so the first UpdateFormatStyles call loads the names from
        /// htmlEditorControlHelper; once slot 0 holds text they are not fetched again.
        /// </summary>
        private string[] _Formats = new string[4];
        /// <summary>
        /// When non-empty, UpdateCaption shows this name instead of htmlEditorControl.FileName. It
        /// is set by the file-path constructor and cleared by New and Open.
        /// </summary>
        private string mFileName = string.Empty;
        /// <summary>
        /// Doctype passed to TidyParse.Parse on save, together with AppSettings.DefaultDocType and
        /// AppSettings.DefaultUseXhtml.
        /// </summary>
        private string _docTypeString = string.Empty;

        /// <summary>
        /// Builds a blank page. The helper control is made visible and put in design mode here, and
        /// it stays visible until UpdateFormatStyles has read the format names from it.
        /// </summary>
        public Editor()
        {
            InitializeComponent();

            toolStripComboBoxFontName.PopulateFonts();
            htmlEditorControlHelper.Visible = true;
            htmlEditorControlHelper.IsDesignMode = true;
            // Design mode is switched on only when it is off, so a control that is already
            // designing is not set again.
            if (!htmlEditorControl.IsDesignMode)
                htmlEditorControl.IsDesignMode = true;
            // The form is registered as the control's container and the control is marked loaded
            // before NewPage creates the empty document.
            htmlEditorControl.ContainerControl = this;
            htmlEditorControl.IsLoaded = true;
            htmlEditorControl.NewPage();
            // At this point mFileName is still empty, so the caption comes from
            // htmlEditorControl.FileName, or is "New Page" when that is empty.
            UpdateCaption();
            // The timer starts last, after the editor and caption are set up.
            timer1.Start();

        }

        /// <summary>
        /// Runs the same setup as the parameterless constructor, then keeps FileName only if it
        /// names an existing file. The page shown is still the blank one created by NewPage.
        /// </summary>
        public Editor(string FileName)
        {
            InitializeComponent();

            toolStripComboBoxFontName.PopulateFonts();
            htmlEditorControlHelper.Visible = true;
            htmlEditorControlHelper.IsDesignMode = true;
            if (!htmlEditorControl.IsDesignMode)
                htmlEditorControl.IsDesignMode = true;
            htmlEditorControl.ContainerControl = this;
            htmlEditorControl.IsLoaded = true;
            htmlEditorControl.NewPage();
            // The caption is computed before mFileName is assigned below, so it does not include
            // FileName until the next UpdateCaption call.
            UpdateCaption();
            // File.Exists returns false for null, empty or nonexistent paths. Such a path leaves
            // mFileName empty, and the caption falls back to the control's own file name or "New
            // Page".
            if (File.Exists(FileName))
            {
                mFileName = FileName;
            }
            timer1.Start();

        }

        private void htmlEditorControl_SelectionChanged(object sender, EventArgs e)
        {
            // The refresh is skipped while the control flags selection changes as ones to ignore.
            if (htmlEditorControl.IgnoreSelectionChange == false)
                UpdateSelectionCommandsState();
        }

        private void HtmlCodeViewer_SelectionChanged(Object sender, EventArgs e)
        {
            // Selection changes in the code viewer always refresh, because this path has no ignore
            // flag.
            UpdateSelectionCommandsState();
        }

        /// <summary>
        /// Refreshes toolbar and format state from the current selection. The mode checks are
        /// separate ifs: Design and Preview first set Copy from the design surface, Design then
        /// adds the editing buttons, and Code overwrites Copy with the viewer's state. Font, list,
        /// alignment and border states are read from the design surface in every mode.
        /// UpdateFormatStyles at the end also refreshes the block-format checks.
        /// </summary>
        private void UpdateSelectionCommandsState()
        {
            if (CurrentViewMode == ViewMode.Design || CurrentViewMode == ViewMode.Preview)
            {
                // Copy is allowed when the control reports copy as enabled or, failing that, when
                // any selection text exists.
                toolStripButtonCopy.Enabled = htmlEditorControl.CommandCopyEnabled() || htmlEditorControl.SelectionText().Length > 0;
            }

            if (CurrentViewMode == ViewMode.Design)
            {
                toolStripButtonCut.Enabled = htmlEditorControl.CommandCutEnabled();
                toolStripButtonPaste.Enabled = htmlEditorControl.CommandPasteEnabled();
                toolStripButtonUndo.Enabled = htmlEditorControl.CommandUndoEnabled();
                toolStripButtonRedo.Enabled = htmlEditorControl.CommandRedoEnabled();
                toolStripButtonInsertImage.Enabled = htmlEditorControl.CommandInsertPictureEnabled();
                // A hyperlink can only be made from selected text, so an empty selection disables
                // the button.
                toolStripButtonInsertHyperlink.Enabled = htmlEditorControl.SelectionText().Length > 0;
            }
            else if (CurrentViewMode == ViewMode.Code)
            {
                toolStripButtonCopy.Enabled = this.HtmlCodeViewerCopyEnabled();
                // Cut reuses the viewer's copy check, so anything that can be copied in the code
                // view can also be cut.
                toolStripButtonCut.Enabled = this.HtmlCodeViewerCopyEnabled();
                toolStripButtonPaste.Enabled = this.HtmlCodeViewerPasteEnabled();
                toolStripButtonUndo.Enabled = this.HtmlCodeViewerUndoEnabled();
                toolStripButtonRedo.Enabled = this.HtmlCodeViewerRedoEnabled();
            }

            // When SelectionFont is null, the font name, size and style controls keep whatever
            // values they had before.
            Font font = htmlEditorControl.SelectionFont;
            if (font != null)
            {
                this.toolStripComboBoxFontName.Text = font.Name;
                this.toolStripComboBoxFontSize.Text = font.Size.ToString();
                this.toolStripButtonFontBold.Checked = font.Bold;
                this.toolStripButtonFontItalic.Checked = font.Italic;
                this.toolStripButtonFontUnderline.Checked = font.Underline;
                this.toolStripButtonFontStrikethrough.Checked = font.Strikeout;
                this.toolStripButtonFontSuperscript.Checked = htmlEditorControl.SelectionFontIsSuperscript();
                this.toolStripButtonFontSubscript.Checked = htmlEditorControl.SelectionFontIsSubscript();
                // Grow is enabled below 48 and shrink above 8. A 12-point selection enables both
                // buttons, while 48 disables grow and 8 disables shrink.
                this.toolStripButtonFontIncrease.Enabled = font.Size < 48;
                this.toolStripButtonFontDecrease.Enabled = font.Size > 8;
            }

            this.toolStripButtonUnorderedList.Checked = htmlEditorControl.SelectionBullets;
            this.toolStripButtonOrderedList.Checked = htmlEditorControl.SelectionNumbering;

            // Alignment codes as read here are 0 for left, 1 for right and 2 for center. Any other
            // value leaves all three buttons unchecked.
            this.toolStripButtonJustifyLeft.Checked = htmlEditorControl.SelectionAlignment == 0;
            this.toolStripButtonJustifyRight.Checked = htmlEditorControl.SelectionAlignment == 1;
            this.toolStripButtonJustifyCenter.Checked = htmlEditorControl.SelectionAlignment == 2;

            this.toolStripMenuItemBorderBottom.Checked = htmlEditorControl.SelectionBorderBottom;
            this.toolStripMenuItemBorderTop.Checked = htmlEditorControl.SelectionBorderTop;
            this.toolStripMenuItemBorderLeft.Checked = htmlEditorControl.SelectionBorderLeft;
            this.toolStripMenuItemBorderRight.Checked = htmlEditorControl.SelectionBorderRight;
            this.toolStripMenuItemBorderOutside.Checked = htmlEditorControl.SelectionBorderOutside;

            // On first use this also loads the style names into the combo and the menu.
            UpdateFormatStyles();
        }

        private void MenuItemInsertColumnToTheLeft_Click(object sender, EventArgs e)
        {
            // For columns, false inserts to the left and true to the right. For rows, true inserts
            // above and false below.
            this.htmlEditorControl.InsertColumn(false);
        }

        private void MenuItemInsertColumnToTheRight_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.InsertColumn(true);
        }

        private void MenuItemInsertRowAbove_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.InsertRow(true);
        }

        private void MenuItemInsertRowBelow_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.InsertRow(false);
        }

        private void MenuItemInsertCaption_Click(object sender, EventArgs e)
        {
            // Inserts a caption with the text "Caption". The Insert menu enables this command only
            // for a table that has no caption yet.
            this.htmlEditorControl.InsertTableCaption("Caption");
        }

        /// <summary>
        /// GetTableProperties(null) reads the current table's settings into the dialog. ModifyTable
        /// applies them only when the dialog returns OK, so Cancel leaves the table untouched. The
        /// using block disposes the dialog in either case.
        /// </summary>
        private void MenuItemTableProperties_Click(object sender, EventArgs e)
        {
            using (TablePropertyForm tablePropertiesForm = new TablePropertyForm())
            {
                // Modify existing control
                HtmlTableProperty p = this.htmlEditorControl.GetTableProperties(null);
                tablePropertiesForm.TableProperties = p;
                if (tablePropertiesForm.ShowDialog(this.ParentForm) == DialogResult.OK)
                {
                    p = tablePropertiesForm.TableProperties;
                    this.htmlEditorControl.ModifyTable(p);
                }
            }
        }

        private void MenuItemEditTable_DropDownOpening(object sender, EventArgs e)
        {
            // Table-level items need the selection to be a table. Modify and Cell Properties
            // instead need a cell under the selection, as reported by GetCellElement(true).
            MenuItemTableDelete.Enabled = htmlEditorControl.IsSelectionTable();
            MenuItemTableSelect.Enabled = htmlEditorControl.IsSelectionTable();
            MenuItemTableProperties.Enabled = htmlEditorControl.IsSelectionTable();
            MenuItemTableModify.Enabled = htmlEditorControl.GetCellElement(true) != null;
            MenuItemCellProperties.Enabled = htmlEditorControl.GetCellElement(true) != null;

        }

        private void MenuItemInsert_DropDownOpening(object sender, EventArgs e)
        {
            // Any exception from these queries is swallowed so that the menu still opens. Items
            // assigned before the failure keep their new state, and the rest keep their previous
            // one.
            try
            {
                MenuItemInsertCellToTheLeft.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemInsertCellToTheRight.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemInsertColumnToTheLeft.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemInsertColumnToTheRight.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemInsertRowAbove.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemInsertRowBelow.Enabled = htmlEditorControl.GetCellElement(true) != null;
                // && short-circuits, so GetTableElement is queried only when the selection is a
                // table. The caption item is enabled only when that table has no caption yet.
                MenuItemInsertCaption.Enabled =
                    htmlEditorControl.IsSelectionTable() && htmlEditorControl.GetTableElement().caption == null;
            }
            catch
            {
            }
        }

        private void MenuItemDelete_DropDownOpening(object sender, EventArgs e)
        {
            try
            {
                MenuItemDeleteRows.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemDeleteColumns.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemDeleteCells.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemDeleteTable.Enabled = htmlEditorControl.IsSelectionTable();
                // This mirrors the Insert check: Delete Caption needs a table that already has a
                // caption.
                MenuItemDeleteCaption.Enabled =
                    htmlEditorControl.IsSelectionTable() && htmlEditorControl.GetTableElement().caption != null;
            }
            catch
            {
            }
        }

        private void MenuItemSelect_DropDownOpening(object sender, EventArgs e)
        {
            try
            {
                MenuItemSelectTable.Enabled = htmlEditorControl.IsSelectionTable();
                MenuItemSelectRow.Enabled = htmlEditorControl.GetCellElement(true) != null;
                MenuItemSelectColumn.Enabled = htmlEditorControl.GetCellElement(true) != null;
                // Select Cell is offered only inside a cell, and only when no cells are selected
                // yet.
                MenuItemSelectCell.Enabled = htmlEditorControl.GetCellElement(true) != null && htmlEditorControl.SelectedCellsCount() == 0;
            }
            catch
            {
            }
        }

        private void MenuItemDeleteRows_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.DeleteRows();
        }

        private void MenuItemDeleteColumns_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.DeleteColumns();
        }

        private void MenuItemDeleteCaption_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.DeleteCaption();
        }

        private void MenuItemDeleteCells_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.DeleteCells();
        }

        private void MenuItemDeleteTable_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.DeleteTable();
        }

        private void MenuItemInsertCellToTheLeft_Click(object sender, EventArgs e)
        {
            // For cells, true inserts to the left and false to the right, which is the opposite of
            // InsertColumn's flag.
            this.htmlEditorControl.InsertCell(true);
        }

        private void MenuItemInsertCellToTheRight_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.InsertCell(false);
        }

        private void MenuItemCellProperties_Click(object sender, EventArgs e)
        {
            // Uses the same read, edit and apply pattern as table properties, but for cells.
            // ModifyCells runs only on OK.
            using (TableCellPropertyForm cellProperties = new TableCellPropertyForm())
            {
                HtmlTableCellProperty p = this.htmlEditorControl.GetTableCellProperties();
                cellProperties.TableCellProperties = p;
                if (cellProperties.ShowDialog(this.ParentForm) == DialogResult.OK)
                {
                    p = cellProperties.TableCellProperties;
                    htmlEditorControl.ModifyCells(p);
                }
            }
        }

        private void MenuItemSplitCells_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.SplitCells();
        }

        private void MenuItemSelectColumn_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.SelectColumn();
        }

        private void MenuItemSelectRow_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.SelectRow();
        }

        private void MenuItemSelectTable_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.SelectTable();
        }

        private void MenuItemSelectCell_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.SelectCell();
        }

        private void MenuItemMergeCells_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.MergeCells();
        }

        private void MenuItemTableInsertTable_Click(object sender, EventArgs e)
        {
            // The dialog starts from a fresh HtmlTableProperty(true) rather than from an existing
            // table. InsertTable runs only on OK.
            using (TablePropertyForm tablePropertiesForm = new TablePropertyForm())
            {
                // This is new control
                HtmlTableProperty p = new HtmlTableProperty(true);
                tablePropertiesForm.TableProperties = p;
                if (tablePropertiesForm.ShowDialog(this.ParentForm) == DialogResult.OK)
                {
                    p = tablePropertiesForm.TableProperties;
                    this.htmlEditorControl.InsertTable(p);
                }
            }
            // This refresh sits outside the using block, so it runs after Cancel as well as after
            // OK.
            UpdateSelectionCommandsState();

        }

        private void MenuItemTableModify_DropDownOpening(object sender, EventArgs e)
        {
            // Merge needs at least two selected cells: a count of 2 enables it, while 1 or 0 does
            // not. Split needs only a cell under the selection.
            MenuItemMergeCells.Enabled = htmlEditorControl.SelectedCellsCount() > 1;
            MenuItemSplitCells.Enabled = htmlEditorControl.GetCellElement(true) != null;
        }

        /// <summary>
        /// Preview is treated as read-only: only Copy can be enabled there, and Cut, Paste, Undo
        /// and Redo are forced off. Any other mode leaves the items as they were.
        /// </summary>
        private void MenuItemEdit_DropDownOpening(object sender, EventArgs e)
        {
            if (CurrentViewMode == ViewMode.Design)
            {
                MenuItemEditCut.Enabled = htmlEditorControl.CommandCutEnabled();
                MenuItemEditCopy.Enabled = htmlEditorControl.CommandCopyEnabled() || htmlEditorControl.SelectionText().Length > 0;
                MenuItemEditUndo.Enabled = htmlEditorControl.CommandUndoEnabled();
                MenuItemEditRedo.Enabled = htmlEditorControl.CommandRedoEnabled();
                MenuItemEditPaste.Enabled = htmlEditorControl.CommandPasteEnabled();
            }
            else if (CurrentViewMode == ViewMode.Preview)
            {
                MenuItemEditCut.Enabled = false;
                MenuItemEditCopy.Enabled = htmlEditorControl.CommandCopyEnabled() || htmlEditorControl.SelectionText().Length > 0;
                MenuItemEditUndo.Enabled = false;
                MenuItemEditRedo.Enabled = false;
                MenuItemEditPaste.Enabled = false;
            }
            else if (CurrentViewMode == ViewMode.Code)
            {
                // In Code view the clipboard, undo and redo states come from the code viewer.
                MenuItemEditCut.Enabled = this.HtmlCodeViewerCopyEnabled();
                MenuItemEditCopy.Enabled = this.HtmlCodeViewerCopyEnabled();
                MenuItemEditPaste.Enabled = this.HtmlCodeViewerPasteEnabled();
                MenuItemEditUndo.Enabled = this.HtmlCodeViewerUndoEnabled();
                MenuItemEditRedo.Enabled = this.HtmlCodeViewerRedoEnabled();
            }
        }

        private void MenuItemInsert_DropDownOpening_1(object sender, EventArgs e)
        {
            // Items without a query of their own borrow another item's state. Break and Bookmark
            // follow Horizontal Line, Screenshot follows Picture, and both extra link items follow
            // Hyperlink.
            MenuItemInsertLine.Enabled = htmlEditorControl.CommandInsertHorizontalLineEnabled();
            MenuItemInsertBreak.Enabled = MenuItemInsertLine.Enabled;
            MenuItemInsertPicture.Enabled = htmlEditorControl.CommandInsertPictureEnabled();
            MenuItemInsertScreenshot.Enabled = MenuItemInsertPicture.Enabled;
            MenuItemInsertHyperlink.Enabled = htmlEditorControl.CommandInsertHyperlinkEnabled();
            MenuItemInsertHyperlinkRelative.Enabled = MenuItemInsertHyperlink.Enabled;
            MenuItemInsertHyperlinkToBookmark.Enabled = MenuItemInsertHyperlink.Enabled;
            MenuItemInsertBookmark.Enabled = MenuItemInsertLine.Enabled;
        }

        private void MenuItemFormat_DropDownOpening(object sender, EventArgs e)
        {
            MenuItemFormatStyle.Enabled = htmlEditorControl.FormatEnabled();
            // Font, Paragraph and Clear all take their state from the FormatEnabled result stored
            // on the Style item.
            MenuItemFormatFont.Enabled = MenuItemFormatStyle.Enabled;
            MenuItemFormatParagraph.Enabled = MenuItemFormatStyle.Enabled;
            MenuItemFormatClear.Enabled = MenuItemFormatStyle.Enabled;
            // Picture Properties is enabled only when the selected element's tag is IMG. The
            // comparison ignores case under the current culture, so "img" also matches.
            MenuItemFormatPictureProperties.Enabled =
                htmlEditorControl.GetSelectionControlTag().Equals(
                    "IMG", StringComparison.CurrentCultureIgnoreCase);
        }

        private void MenuItemFormatStyle_DropDownOpening(object sender, EventArgs e)
        {
            UpdateFormatStyles();
        }

        /// <summary>
        /// Loads the four block-format names on demand and shows them, then refreshes which one is
        /// active. Loading runs only while slot 0 is null or empty. On success the names go into
        /// combo entries 0 to 3 and the four style menu items, and the helper is hidden. The method
        /// returns false without refreshing the checks when the helper gives no array or an empty
        /// first name, and the next call tries again.
        /// </summary>
        private bool UpdateFormatStyles()
        {
            if (_Formats == null || _Formats[0] == null || _Formats[0] == "")
            {
                // A null result is stored as well; the _Formats == null test above then makes the
                // next call retry.
                _Formats = htmlEditorControlHelper.GetFormats();
                if (_Formats == null)
                {
                    return false;
                }
                if (_Formats[0] == null || _Formats[0] == "")
                {
                    return false;
                }

                // Each slot is added when the combo has too few entries and overwritten otherwise,
                // so a repeated load replaces entries instead of appending them. For example, with
                // two entries already present, slots 0 and 1 are overwritten and slots 2 and 3 are
                // added.
                if (toolStripComboBoxStyle.Items.Count == 0)
                {
                    toolStripComboBoxStyle.Items.Add(_Formats[0]);
                }
                else
                {
                    toolStripComboBoxStyle.Items[0] = _Formats[0];
                }

                MenuItemFormatStyle1.Text = _Formats[0];
                if (toolStripComboBoxStyle.Items.Count < 2)
                {
                    toolStripComboBoxStyle.Items.Add(_Formats[1]);
                }
                else
                {
                    toolStripComboBoxStyle.Items[1] = _Formats[1];
                }

                MenuItemFormatStyle2.Text = _Formats[1];
                if (toolStripComboBoxStyle.Items.Count < 3)
                {
                    toolStripComboBoxStyle.Items.Add(_Formats[2]);
                }
                else
                {
                    toolStripComboBoxStyle.Items[2] = _Formats[2];
                }

                MenuItemFormatStyle3.Text = _Formats[2];
                if (toolStripComboBoxStyle.Items.Count < 4)
                {
                    toolStripComboBoxStyle.Items.Add(_Formats[3]);
                }
                else
                {
                    toolStripComboBoxStyle.Items[3] = _Formats[3];
                }

                MenuItemFormatStyle4.Text = _Formats[3];

                // The helper is hidden only after all four names are placed. It has been visible
                // since construction.
                htmlEditorControlHelper.Visible = false;
            }

            UpdateFormatBlockCommandsState();
            return true;
        }

        /// <summary>
        /// An item is checked when its text compares equal to FormatBlock under string.CompareTo,
        /// which is culture-sensitive and case-sensitive. A null FormatBlock compares as greater,
        /// so no item is checked. The combo text shows FormatBlock even when it is not one of the
        /// four names.
        /// </summary>
        public void UpdateFormatBlockCommandsState()
        {
            MenuItemFormatStyle1.Checked = (MenuItemFormatStyle1.Text.CompareTo(htmlEditorControl.FormatBlock) == 0);
            MenuItemFormatStyle2.Checked = (MenuItemFormatStyle2.Text.CompareTo(htmlEditorControl.FormatBlock) == 0);
            MenuItemFormatStyle3.Checked = (MenuItemFormatStyle3.Text.CompareTo(htmlEditorControl.FormatBlock) == 0);
            MenuItemFormatStyle4.Checked = (MenuItemFormatStyle4.Text.CompareTo(htmlEditorControl.FormatBlock) == 0);
            this.toolStripComboBoxStyle.Text = htmlEditorControl.FormatBlock;
        }

        private void MenuItemFormatFont_DropDownOpening(object sender, EventArgs e)
        {
            // These checks are read fresh from the design surface each time the Font submenu
            // opens.
            MenuItemFontBold.Checked = htmlEditorControl.SelectionFontIsBold();
            MenuItemFontItalic.Checked = htmlEditorControl.SelectionFontIsItalic();
            MenuItemFontUnderline.Checked = htmlEditorControl.SelectionFontIsUnderline();
            MenuItemFontStrikethrough.Checked = htmlEditorControl.SelectionFontIsStrikeout();
            MenuItemFontSubscript.Checked = htmlEditorControl.SelectionFontIsSubscript();
            MenuItemFontSuperscript.Checked = htmlEditorControl.SelectionFontIsSuperscript();
        }

        private void MenuItemFormatParagraph_DropDownOpening(object sender, EventArgs e)
        {
            // The alignment codes match those in UpdateSelectionCommandsState: 0 is left, 2 is
            // center and 1 is right. Borders and Shading are disabled while any table cells are
            // selected.
            MenuItemParagraphJustifyLeft.Checked = htmlEditorControl.SelectionAlignment == 0;
            MenuItemParagraphJustifyCenter.Checked = htmlEditorControl.SelectionAlignment == 2;
            MenuItemParagraphJustifyRight.Checked = htmlEditorControl.SelectionAlignment == 1;
            MenuItemParagraphOrderedList.Checked = htmlEditorControl.SelectionNumbering;
            MenuItemParagraphUnorderedList.Checked = htmlEditorControl.SelectionBullets;
            MenuItemParagraphBorders.Enabled = htmlEditorControl.SelectedCellsCount() == 0;
            MenuItemParagraphShading.Enabled = htmlEditorControl.SelectedCellsCount() == 0;
        }

        private void MenuItemParagraphBorders_DropDownOpening(object sender, EventArgs e)
        {
            // Fills the submenu's checks from the current selection. The toolbar's border items
            // are kept in step separately by UpdateSelectionCommandsState.
            MenuItemBorderBottom.Checked = htmlEditorControl.SelectionBorderBottom;
            MenuItemBorderTop.Checked = htmlEditorControl.SelectionBorderTop;
            MenuItemBorderLeft.Checked = htmlEditorControl.SelectionBorderLeft;
            MenuItemBorderRight.Checked = htmlEditorControl.SelectionBorderRight;
            MenuItemBorderOutside.Checked = htmlEditorControl.SelectionBorderOutside;
        }

        private void MenuItemFileNew_Click(object sender, System.EventArgs e)
        {
            // RequestForSaving may offer to save first, and Cancel aborts before anything changes.
            if (RequestForSaving() == DialogResult.Cancel) return;
            mFileName = string.Empty;   // a name left by Save As must not be loaded over the new page
            _docTypeString = string.Empty;   // a new page gets the default doctype, not the last page's
            htmlEditorControl.NewPage();
            UpdateCaption();
        }

        private void MenuItemFileOpen_Click(object sender, System.EventArgs e)
        {
            // Open aborts on Cancel at the save prompt, when SelectHtmlFile returns null, or when
            // the chosen path does not exist.
            if (RequestForSaving() == DialogResult.Cancel) return;
            string fileName = SelectHtmlFile(null, null);

            if (fileName == null) return;
            if (!File.Exists(fileName)) return;
            // Cleared so that the caption follows the control's FileName, which is set next,
            // instead of a name kept from the constructor.
            mFileName = string.Empty;

            htmlEditorControl.FileName = fileName;
            // The file text goes into the code viewer first and is then loaded into the design
            // surface from that same text, so both views start from identical source.
            HtmlCodeViewer.Text = HtmlFileContent(fileName);
            LoadHtmlContentToEditor(HtmlCodeViewer.Text, fileName);
            UpdateCaption();
        }

        private void MenuItemFileSave_Click(object sender, System.EventArgs e)
        {
            // In Design mode the code viewer is brought up to date before saving: the document
            // source is read, the temporary base tag is removed, and the markup is tidied against
            // the page doctype and the app defaults. Code and Preview modes skip this sync.
            if (CurrentViewMode == ViewMode.Design)
            {
                string html = htmlEditorControl.GetDocumentSource();
                // The base tag is removed before tidying, so it never reaches the viewer text.
                RemoveTempBaseTag(ref html);

                TidyParse.Parse(ref html, _docTypeString, AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml);

                HtmlCodeViewer.Text = html;
            }
            SaveFile(htmlEditorControl.FileName);
            UpdateCaption();
        }

        private void MenuItemFileSaveAs_Click(object sender, System.EventArgs e)
        {
            // Uses the same Design-mode sync as Save, so the prompt saves current markup.
            if (CurrentViewMode == ViewMode.Design)
            {
                string html = htmlEditorControl.GetDocumentSource();
                RemoveTempBaseTag(ref html);

                TidyParse.Parse(ref html, _docTypeString, AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml);

                HtmlCodeViewer.Text = html;
            }
            // Only the name part of the current path is suggested, e.g. a FileName ending in
            // \site\index.htm suggests "index.htm".
            SaveFilePrompt(Path.GetFileName(htmlEditorControl.FileName));
            UpdateCaption();
        }

        /// <summary>
        /// Picks the title name in this order: mFileName if non-empty, then the control's FileName,
        /// then "New Page". When both are empty the title reads "HTML Editor - New Page".
        /// </summary>
        private void UpdateCaption()
        {
            string filename = htmlEditorControl.FileName;
            if ( mFileName.Length > 0 )
            {
                filename = mFileName;
            }
            if (filename == null || filename.Length == 0) filename = "New Page";
            this.Text = "HTML Editor - " + filename;
        }

        private void MenuItemFileExit_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void MenuItemEditUndo_Click(object sender, System.EventArgs e)
        {
            // In Code view, undo goes to Scintilla's UndoRedo and returns at once without
            // refreshing state. In the other views it undoes in the design surface and then
            // refreshes.
            if (CurrentViewMode == ViewMode.Code)
            {
                this.HtmlCodeViewer.UndoRedo.Undo();
                return;
            }
            htmlEditorControl.Undo();
            UpdateSelectionCommandsState();
        }

        private void MenuItemEditRedo_Click(object sender, System.EventArgs e)
        {
            // Follows the same split as Undo: Scintilla handles Code view, and the design surface
            // handles the other views.
            if (CurrentViewMode == ViewMode.Code)
            {
                this.HtmlCodeViewer.UndoRedo.Redo();
                return;
            }
            htmlEditorControl.Redo();
            UpdateSelectionCommandsState();
        }

        private void MenuItemEditCut_Click(object sender, System.EventArgs e)
        {
            // In Code view, cut, copy and paste are sent to the viewer as the matching window
            // messages through HtmlCodeViewerAction. Other views use the design surface's own
            // clipboard commands, with no refresh afterwards.
            if (CurrentViewMode == ViewMode.Code)
            {
                this.HtmlCodeViewerAction(WM_CUT);
                return;
            }
            htmlEditorControl.Cut();
        }

        private void MenuItemEditCopy_Click(object sender, System.EventArgs e)
        {
            if (CurrentViewMode == ViewMode.Code)
            {
                this.HtmlCodeViewerAction(WM_COPY);
                return;
            }
            htmlEditorControl.Copy();
        }

        private void MenuItemEditPaste_Click(object sender, System.EventArgs e)
        {
            if (CurrentViewMode == ViewMode.Code)
            {
                this.HtmlCodeViewerAction(WM_PASTE);
                return;
            }
            htmlEditorControl.Paste();
        }

        private void MenuItemEditDelete_Click(object sender, System.EventArgs e)
        {
            // In Code view, only the viewer's selection is deleted, and the design document is not
            // touched.
            if (CurrentViewMode == ViewMode.Code)
            {
                HtmlCodeViewerDeleteSelected();
                return;
            }
            htmlEditorControl.DeleteSelection();
        }

        private void MenuItemEditSelectAll_Click(object sender, System.EventArgs e)
        {
            if (CurrentViewMode == ViewMode.Code)
            {
                this.HtmlCodeViewerSelectAll();
                return;
            }
            htmlEditorControl.SelectAll();
        }

        private void MenuItemEditFind_Click(object sender, System.EventArgs e)
        {
            // Find covers Design and Preview through the control's dialog, and Code through
            // Scintilla's find panel.
            if (CurrentViewMode == ViewMode.Design || CurrentViewMode == ViewMode.Preview)
                htmlEditorControl.ShowFindDialog();
            else if (CurrentViewMode == ViewMode.Code)
                this.HtmlCodeViewer.FindReplace.ShowFind();
        }

        private void MenuItemEditReplace_Click(object sender, System.EventArgs e)
        {
            // Replace is offered only for Design and Code, so in Preview this command does
            // nothing.
            if (CurrentViewMode == ViewMode.Design)
                htmlEditorControl.FindReplacePrompt(true);
            else if (CurrentViewMode == ViewMode.Code)
                this.HtmlCodeViewer.FindReplace.ShowReplace();
        }

        private void MenuItemInsertBreak_Click(object sender, System.EventArgs e)
        {
            // Each insert command refreshes state afterwards, because inserting moves the
            // selection.
            htmlEditorControl.InsertBreak();
            UpdateSelectionCommandsState();
        }

        private void MenuItemInsertLine_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.InsertLine();
            UpdateSelectionCommandsState();
        }

        private void MenuItemInsertPicture_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.InsertImage(true, null);
            UpdateSelectionCommandsState();
        }

        private void MenuItemInsertScreenshot_Click(object sender, System.EventArgs e)
        {
        }

        private void MenuItemInsertHyperlink_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.InsertHyperlink();
            UpdateSelectionCommandsState();
        }

        private void MenuItemInsertHyperlinkRelative_Click(object sender, System.EventArgs e)
        {
            MessageBox.Show( "Underway" );
            UpdateSelectionCommandsState();
        }

        private void MenuItemInsertHyperlinkToBookmark_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.InsertHyperlinkToBookmark();
            UpdateSelectionCommandsState();
        }

        private void MenuItemInsertBookmark_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.InsertBookmark();
            UpdateSelectionCommandsState();
        }

        private void MenuItemInsertSymbol_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.InsertSymbol();
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontDialog_Click(object sender, System.EventArgs e)
        {
            OpenFontDialog();
        }

        /// <summary>
        /// Seeds the dialog with the selection's font and applies the chosen font only on OK.
        /// Simulated styles and color are turned off, while effects stay on so underline and
        /// strikeout can be picked. Color has its own commands.
        /// </summary>
        private void OpenFontDialog()
        {
            this.fontDialog.AllowSimulations = false;
            this.fontDialog.ShowColor = false;
            this.fontDialog.ShowEffects = true;
            this.fontDialog.Font = htmlEditorControl.SelectionFont;
            if (this.fontDialog.ShowDialog() == DialogResult.OK)
            {
                htmlEditorControl.SelectionFont = fontDialog.Font;
                UpdateSelectionCommandsState();
            }
        }

        private void MenuItemFontBold_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SetSelectionBold();
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontItalic_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SetSelectionItalic();
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontUnderline_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SetSelectionUnderline();
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontStrikethrough_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SetSelectionStrike();
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontSubscript_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SetSelectionSubscript();
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontSuperscript_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SetSelectionSuperscript();
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontGrow_Click(object sender, System.EventArgs e)
        {
            // Grow passes +1 and Shrink passes -1 to FormatFontChange. The refresh afterwards
            // re-applies the 48 and 8 limits to the toolbar buttons.
            htmlEditorControl.FormatFontChange(1);
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontShrink_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.FormatFontChange(-1);
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontColor_Click(object sender, System.EventArgs e)
        {
            // The dialog opens on the selection's current color. The refresh afterwards runs
            // whether or not the user confirms.
            colorDialog.Color = htmlEditorControl.SelectionForeColor;
            if (colorDialog.ShowDialog() == DialogResult.OK)
            {
                htmlEditorControl.SelectionForeColor = colorDialog.Color;
            }
            UpdateSelectionCommandsState();
        }

        private void MenuItemFontHighlightColor_Click(object sender, System.EventArgs e)
        {
            colorDialog.Color = htmlEditorControl.SelectionBackColor;
            if (colorDialog.ShowDialog() == DialogResult.OK)
            {
                htmlEditorControl.SelectionBackColor = colorDialog.Color;
            }
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphOrderedList_Click(object sender, System.EventArgs e)
        {
            // Each list toggle reads the current state and writes its inverse, so a numbered
            // selection loses its numbering.
            htmlEditorControl.SelectionNumbering = !htmlEditorControl.SelectionNumbering;
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphUnorderedList_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SelectionBullets = !htmlEditorControl.SelectionBullets;
            UpdateSelectionCommandsState();
        }

        private void MenuItemFormatClear_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.ClearSelectionFormatting();
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphDecreaseIndent_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.Outdent();
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphIncreaseIndent_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.Indent();
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphJustifyLeft_Click(object sender, System.EventArgs e)
        {
            // These codes must match the checks in UpdateSelectionCommandsState: 0 is left, 2 is
            // center and 1 is right.
            htmlEditorControl.SelectionAlignment = 0;
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphJustifyCenter_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SelectionAlignment = 2;
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphJustifyRight_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SelectionAlignment = 1;
            UpdateSelectionCommandsState();
        }

        private void MenuItemParagraphShading_Click(object sender, System.EventArgs e)
        {
            // colorDialog is shared with the font color commands, so Reset clears the color they
            // left before the dialog is shown. Shading is applied only on OK.
            colorDialog.Reset();
            if (colorDialog.ShowDialog() == DialogResult.OK)
            {
                htmlEditorControl.SetSelectionShading(colorDialog.Color);
            }
            UpdateSelectionCommandsState();
        }

        private void MenuItemBorderBottom_Click(object sender, System.EventArgs e)
        {
            // Each border toggle inverts that side's current state. The refresh then updates the
            // toolbar's border check marks.
            htmlEditorControl.SelectionBorderBottom = !htmlEditorControl.SelectionBorderBottom;
            UpdateSelectionCommandsState();
        }

        private void MenuItemBorderTop_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SelectionBorderTop = !htmlEditorControl.SelectionBorderTop;
            UpdateSelectionCommandsState();
        }

        private void MenuItemBorderLeft_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SelectionBorderLeft = !htmlEditorControl.SelectionBorderLeft;
            UpdateSelectionCommandsState();
        }

        private void MenuItemBorderRight_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SelectionBorderRight = !htmlEditorControl.SelectionBorderRight;
            UpdateSelectionCommandsState();
        }

        private void MenuItemBorderOutside_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.SelectionBorderOutside = !htmlEditorControl.SelectionBorderOutside;
            UpdateSelectionCommandsState();
        }
    }
}
