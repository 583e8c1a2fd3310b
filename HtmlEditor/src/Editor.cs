/*
 * Builds the editor form's menus, toolbars and editing surfaces, routing toolbar and context items
 * to the same menu handlers.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;

using quavitra;

namespace HtmlEditor
{
	/// <summary>
	/// Editor Edit menu and toolbar help editing the html markup.
	/// </summary>
	public partial class Editor : Form
	{
		/// <summary>
		/// The helper editor starts hidden and off-screen, and the code viewer starts hidden over
		/// the design editor.
		/// </summary>
		private void InitializeComponent() 
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Editor));
			this.fontDialog = new FontDialog();
			this.colorDialog = new ColorDialog();
            this.MenuItemFile = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFileNew = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFileOpen = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemClose = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuFileSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemFileSave = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFileSaveAs = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuFileSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemFilePageSetup = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFilePrintPreview = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFilePrint = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuFileSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemFileExit = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemEdit = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemEditUndo = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemEditRedo = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuEditSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemEditCut = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemEditCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemEditPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuEditSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemEditDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemEditSelectAll = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuEditSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemEditFind = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemEditReplace = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsert = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertBreak = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertLine = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertPicture = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertScreenshot = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuInsertSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemInsertHyperlink = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertHyperlinkRelative = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertHyperlinkToBookmark = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuInsertSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemInsertBookmark = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertSymbol = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormat = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatStyle = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatStyle1 = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatStyle2 = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatStyle3 = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatStyle4 = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatFont = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontDialog = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontBold = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontItalic = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontUnderline = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontStrikethrough = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontSubscript = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontSuperscript = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontGrow = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontShrink = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontColor = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFontHighlightColor = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatParagraph = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemParagraphOrderedList = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemParagraphUnorderedList = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuParagraphSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemParagraphDecreaseIndent = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemParagraphIncreaseIndent = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuParagraphSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemParagraphJustifyLeft = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemParagraphJustifyCenter = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemParagraphJustifyRight = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuParagraphSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemParagraphShading = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemParagraphBorders = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemBorderBottom = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemBorderTop = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemBorderLeft = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemBorderRight = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuBordersSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemBorderOutside = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemBorderNo = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemFormatClear = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuFormatSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemFormatPictureProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemTools = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemToolsSpelling = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemTable = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemTableInsert = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemTableInsertTable = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuTableInsertSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemInsertColumnToTheLeft = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertColumnToTheRight = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuTableInsertSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemInsertRowAbove = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertRowBelow = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuTableInsertSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemInsertCellToTheLeft = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemInsertCellToTheRight = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuTableInsertSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemInsertCaption = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemTableDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDeleteRows = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDeleteColumns = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDeleteCells = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDeleteCaption = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDeleteTable = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemTableSelect = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemSelectTable = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemSelectRow = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemSelectColumn = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemSelectCell = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemTableModify = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemSplitCells = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemMergeCells = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuTableSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemTableProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemCellProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditor = new System.Windows.Forms.MenuStrip();
            this.MenuItemView = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewDesign = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewCode = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewPreview = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemViewStatusbar = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemViewWordWrap = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemViewFoldLevel = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewUnfoldLevel = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewFoldAll = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewUnfoldAll = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.MenuItemViewNavigateForvard = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemViewNavigateBackward = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemHelpAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.contextMenuItemCut = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.contextMenuItemInsertRow = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemInsertColumn = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemDeleteRows = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemDeleteColumns = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemDeleteCells = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemSplitCells = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemMergeCells = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.contextMenuItemTableProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemCellProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.contextMenuItemFont = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuItemImagProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.statusStrip = new System.Windows.Forms.StatusStrip();
            this.StatusLabelInfo = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripEdit = new System.Windows.Forms.ToolStrip();
            this.toolStripButtonNew = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonOpen = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonSave = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonSaveAs = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonPrintPreview = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonPrint = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonCut = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonCopy = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonPaste = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonFind = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonSpelling = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonUndo = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonRedo = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonInsertImage = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonInsertHyperlink = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonInsertTable = new System.Windows.Forms.ToolStripButton();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.timer2 = new System.Windows.Forms.Timer(this.components);
            this.htmlEditorControlHelper = new quavitra.HtmlEditorControl();
            this.htmlEditorControl = new quavitra.HtmlEditorControl();
            this.toolStripFormat = new System.Windows.Forms.ToolStrip();
            this.toolStripComboBoxStyle = new System.Windows.Forms.ToolStripComboBox();
            this.toolStripComboBoxFontName = new HtmlEditor.ToolStripFontComboBox();
            this.toolStripComboBoxFontSize = new System.Windows.Forms.ToolStripComboBox();
            this.toolStripButtonFontBold = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonFontItalic = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonFontUnderline = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonFontStrikethrough = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonFontSuperscript = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonFontSubscript = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonFontDecrease = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonFontIncrease = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripColorPickerFontColor = new OfficePickers.ColorPicker.ToolStripColorPicker();
            this.toolStripColorPickerHighlightColor = new OfficePickers.ColorPicker.ToolStripColorPicker();
            this.toolStripButtonClearFormatting = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonJustifyLeft = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonJustifyCenter = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonJustifyRight = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonOrderedList = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonUnorderedList = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonIndent = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonOutdent = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripColorPickerShading = new OfficePickers.ColorPicker.ToolStripColorPicker();
            this.toolStripDropDownBorders = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripMenuItemBorderBottom = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemBorderTop = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemBorderLeft = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemBorderRight = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemBorderOutside = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemBorderNo = new System.Windows.Forms.ToolStripMenuItem();
            this.HtmlCodeViewer = new ScintillaNet.Scintilla();
            this.menuEditor.SuspendLayout();
            this.contextMenu.SuspendLayout();
            this.statusStrip.SuspendLayout();
            this.toolStripEdit.SuspendLayout();
            this.toolStripFormat.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.HtmlCodeViewer)).BeginInit();
            this.SuspendLayout();
            // 
            // MenuItemFile
            // 
            this.MenuItemFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemFileNew,
            this.MenuItemFileOpen,
            this.MenuItemClose,
            this.MenuFileSeparator1,
            this.MenuItemFileSave,
            this.MenuItemFileSaveAs,
            this.MenuFileSeparator2,
            this.MenuItemFilePageSetup,
            this.MenuItemFilePrintPreview,
            this.MenuItemFilePrint,
            this.MenuFileSeparator3,
            this.MenuItemFileExit});
            this.MenuItemFile.Name = "MenuItemFile";
            this.MenuItemFile.Size = new System.Drawing.Size(37, 20);
            this.MenuItemFile.Text = "&File";
            // 
            // MenuItemFileNew
            // 
            this.MenuItemFileNew.Image = global::HtmlEditor.Properties.Resources.pageblank16;
            this.MenuItemFileNew.Name = "MenuItemFileNew";
            this.MenuItemFileNew.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.N)));
            this.MenuItemFileNew.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFileNew.Text = "&New";
            this.MenuItemFileNew.Click += new System.EventHandler(this.MenuItemFileNew_Click);
            // 
            // MenuItemFileOpen
            // 
            this.MenuItemFileOpen.Image = global::HtmlEditor.Properties.Resources.open16;
            this.MenuItemFileOpen.Name = "MenuItemFileOpen";
            this.MenuItemFileOpen.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.O)));
            this.MenuItemFileOpen.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFileOpen.Text = "&Open...";
            this.MenuItemFileOpen.Click += new System.EventHandler(this.MenuItemFileOpen_Click);
            // 
            // MenuItemClose
            // 
            this.MenuItemClose.Name = "MenuItemClose";
            this.MenuItemClose.Size = new System.Drawing.Size(184, 22);
            this.MenuItemClose.Text = "&Close";
            this.MenuItemClose.Visible = false;
            // 
            // MenuFileSeparator1
            // 
            this.MenuFileSeparator1.Name = "MenuFileSeparator1";
            this.MenuFileSeparator1.Size = new System.Drawing.Size(181, 6);
            // 
            // MenuItemFileSave
            // 
            this.MenuItemFileSave.Image = global::HtmlEditor.Properties.Resources.save16;
            this.MenuItemFileSave.Name = "MenuItemFileSave";
            this.MenuItemFileSave.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.S)));
            this.MenuItemFileSave.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFileSave.Text = "&Save";
            this.MenuItemFileSave.Click += new System.EventHandler(this.MenuItemFileSave_Click);
            // 
            // MenuItemFileSaveAs
            // 
            this.MenuItemFileSaveAs.Image = global::HtmlEditor.Properties.Resources.saveas16;
            this.MenuItemFileSaveAs.Name = "MenuItemFileSaveAs";
            this.MenuItemFileSaveAs.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFileSaveAs.Text = "Save &As...";
            this.MenuItemFileSaveAs.Click += new System.EventHandler(this.MenuItemFileSaveAs_Click);
            // 
            // MenuFileSeparator2
            // 
            this.MenuFileSeparator2.Name = "MenuFileSeparator2";
            this.MenuFileSeparator2.Size = new System.Drawing.Size(181, 6);
            // 
            // MenuItemFilePageSetup
            // 
            this.MenuItemFilePageSetup.Name = "MenuItemFilePageSetup";
            this.MenuItemFilePageSetup.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFilePageSetup.Text = "Pa&ge Setup...";
            this.MenuItemFilePageSetup.Click += new System.EventHandler(this.MenuItemFilePageSetup_Click);
            // 
            // MenuItemFilePrintPreview
            // 
            this.MenuItemFilePrintPreview.Image = global::HtmlEditor.Properties.Resources.printpreview16;
            this.MenuItemFilePrintPreview.Name = "MenuItemFilePrintPreview";
            this.MenuItemFilePrintPreview.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.P)));
            this.MenuItemFilePrintPreview.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFilePrintPreview.Text = "&Print Preview";
            this.MenuItemFilePrintPreview.Click += new System.EventHandler(this.MenuItemFilePrintPreview_Click);
            // 
            // MenuItemFilePrint
            // 
            this.MenuItemFilePrint.Image = global::HtmlEditor.Properties.Resources.print16;
            this.MenuItemFilePrint.Name = "MenuItemFilePrint";
            this.MenuItemFilePrint.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFilePrint.Text = "Print...";
            this.MenuItemFilePrint.Click += new System.EventHandler(this.MenuItemFilePrint_Click);
            // 
            // MenuFileSeparator3
            // 
            this.MenuFileSeparator3.Name = "MenuFileSeparator3";
            this.MenuFileSeparator3.Size = new System.Drawing.Size(181, 6);
            // 
            // MenuItemFileExit
            // 
            this.MenuItemFileExit.Name = "MenuItemFileExit";
            this.MenuItemFileExit.Size = new System.Drawing.Size(184, 22);
            this.MenuItemFileExit.Text = "E&xit";
            this.MenuItemFileExit.Click += new System.EventHandler(this.MenuItemFileExit_Click);
            // 
            // MenuItemEdit
            // 
            this.MenuItemEdit.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemEditUndo,
            this.MenuItemEditRedo,
            this.MenuEditSeparator1,
            this.MenuItemEditCut,
            this.MenuItemEditCopy,
            this.MenuItemEditPaste,
            this.MenuEditSeparator2,
            this.MenuItemEditDelete,
            this.MenuItemEditSelectAll,
            this.MenuEditSeparator3,
            this.MenuItemEditFind,
            this.MenuItemEditReplace});
            this.MenuItemEdit.Name = "MenuItemEdit";
            this.MenuItemEdit.Size = new System.Drawing.Size(39, 20);
            this.MenuItemEdit.Text = "&Edit";
            this.MenuItemEdit.DropDownOpening += new System.EventHandler(this.MenuItemEdit_DropDownOpening);
            // 
            // MenuItemEditUndo
            // 
            this.MenuItemEditUndo.Image = global::HtmlEditor.Properties.Resources.undo16;
            this.MenuItemEditUndo.Name = "MenuItemEditUndo";
            this.MenuItemEditUndo.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Z)));
            this.MenuItemEditUndo.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditUndo.Text = "&Undo";
            this.MenuItemEditUndo.Click += new System.EventHandler(this.MenuItemEditUndo_Click);
            // 
            // MenuItemEditRedo
            // 
            this.MenuItemEditRedo.Image = global::HtmlEditor.Properties.Resources.redo16;
            this.MenuItemEditRedo.Name = "MenuItemEditRedo";
            this.MenuItemEditRedo.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Y)));
            this.MenuItemEditRedo.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditRedo.Text = "&Redo";
            this.MenuItemEditRedo.Click += new System.EventHandler(this.MenuItemEditRedo_Click);
            // 
            // MenuEditSeparator1
            // 
            this.MenuEditSeparator1.Name = "MenuEditSeparator1";
            this.MenuEditSeparator1.Size = new System.Drawing.Size(161, 6);
            // 
            // MenuItemEditCut
            // 
            this.MenuItemEditCut.Image = global::HtmlEditor.Properties.Resources.cut16;
            this.MenuItemEditCut.Name = "MenuItemEditCut";
            this.MenuItemEditCut.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.X)));
            this.MenuItemEditCut.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditCut.Text = "Cu&t";
            this.MenuItemEditCut.Click += new System.EventHandler(this.MenuItemEditCut_Click);
            // 
            // MenuItemEditCopy
            // 
            this.MenuItemEditCopy.Image = global::HtmlEditor.Properties.Resources.copy16;
            this.MenuItemEditCopy.Name = "MenuItemEditCopy";
            this.MenuItemEditCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.MenuItemEditCopy.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditCopy.Text = "&Copy";
            this.MenuItemEditCopy.Click += new System.EventHandler(this.MenuItemEditCopy_Click);
            // 
            // MenuItemEditPaste
            // 
            this.MenuItemEditPaste.Image = global::HtmlEditor.Properties.Resources.paste16;
            this.MenuItemEditPaste.Name = "MenuItemEditPaste";
            this.MenuItemEditPaste.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.MenuItemEditPaste.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditPaste.Text = "&Paste";
            this.MenuItemEditPaste.Click += new System.EventHandler(this.MenuItemEditPaste_Click);
            // 
            // MenuEditSeparator2
            // 
            this.MenuEditSeparator2.Name = "MenuEditSeparator2";
            this.MenuEditSeparator2.Size = new System.Drawing.Size(161, 6);
            // 
            // MenuItemEditDelete
            // 
            this.MenuItemEditDelete.Image = global::HtmlEditor.Properties.Resources.delete16;
            this.MenuItemEditDelete.Name = "MenuItemEditDelete";
            this.MenuItemEditDelete.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditDelete.Text = "&Delete";
            this.MenuItemEditDelete.Click += new System.EventHandler(this.MenuItemEditDelete_Click);
            // 
            // MenuItemEditSelectAll
            // 
            this.MenuItemEditSelectAll.Name = "MenuItemEditSelectAll";
            this.MenuItemEditSelectAll.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.A)));
            this.MenuItemEditSelectAll.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditSelectAll.Text = "Select A&ll";
            this.MenuItemEditSelectAll.Click += new System.EventHandler(this.MenuItemEditSelectAll_Click);
            // 
            // MenuEditSeparator3
            // 
            this.MenuEditSeparator3.Name = "MenuEditSeparator3";
            this.MenuEditSeparator3.Size = new System.Drawing.Size(161, 6);
            // 
            // MenuItemEditFind
            // 
            this.MenuItemEditFind.Image = global::HtmlEditor.Properties.Resources.find16;
            this.MenuItemEditFind.Name = "MenuItemEditFind";
            this.MenuItemEditFind.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.F)));
            this.MenuItemEditFind.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditFind.Text = "&Find";
            this.MenuItemEditFind.Click += new System.EventHandler(this.MenuItemEditFind_Click);
            // 
            // MenuItemEditReplace
            // 
            this.MenuItemEditReplace.Image = global::HtmlEditor.Properties.Resources.replace16;
            this.MenuItemEditReplace.Name = "MenuItemEditReplace";
            this.MenuItemEditReplace.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.H)));
            this.MenuItemEditReplace.Size = new System.Drawing.Size(164, 22);
            this.MenuItemEditReplace.Text = "R&eplace";
            this.MenuItemEditReplace.Click += new System.EventHandler(this.MenuItemEditReplace_Click);
            // 
            // MenuItemInsert
            // 
            this.MenuItemInsert.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemInsertBreak,
            this.MenuItemInsertLine,
            this.MenuItemInsertPicture,
            this.MenuItemInsertScreenshot,
            this.MenuInsertSeparator1,
            this.MenuItemInsertHyperlink,
            this.MenuItemInsertHyperlinkRelative,
            this.MenuItemInsertHyperlinkToBookmark,
            this.MenuInsertSeparator2,
            this.MenuItemInsertBookmark,
            this.MenuItemInsertSymbol});
            this.MenuItemInsert.Name = "MenuItemInsert";
            this.MenuItemInsert.Size = new System.Drawing.Size(48, 20);
            this.MenuItemInsert.Text = "&Insert";
            this.MenuItemInsert.DropDownOpening += new System.EventHandler(this.MenuItemInsert_DropDownOpening_1);
            // 
            // MenuItemInsertBreak
            // 
            this.MenuItemInsertBreak.Name = "MenuItemInsertBreak";
            this.MenuItemInsertBreak.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertBreak.Text = "&Break";
            this.MenuItemInsertBreak.Click += new System.EventHandler(this.MenuItemInsertBreak_Click);
            // 
            // MenuItemInsertLine
            // 
            this.MenuItemInsertLine.Name = "MenuItemInsertLine";
            this.MenuItemInsertLine.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertLine.Text = "Horizontal &Line";
            this.MenuItemInsertLine.Click += new System.EventHandler(this.MenuItemInsertLine_Click);
            // 
            // MenuItemInsertPicture
            // 
            this.MenuItemInsertPicture.Image = global::HtmlEditor.Properties.Resources.InsertPicture16;
            this.MenuItemInsertPicture.Name = "MenuItemInsertPicture";
            this.MenuItemInsertPicture.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertPicture.Text = "&Picture...";
            this.MenuItemInsertPicture.Click += new System.EventHandler(this.MenuItemInsertPicture_Click);
            // 
            // MenuItemInsertScreenshot
            // 
            this.MenuItemInsertScreenshot.Name = "MenuItemInsertScreenshot";
            this.MenuItemInsertScreenshot.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertScreenshot.Text = "&Screenshot";
            this.MenuItemInsertScreenshot.Visible = false;
            this.MenuItemInsertScreenshot.Click += new System.EventHandler(this.MenuItemInsertScreenshot_Click);
            // 
            // MenuInsertSeparator1
            // 
            this.MenuInsertSeparator1.Name = "MenuInsertSeparator1";
            this.MenuInsertSeparator1.Size = new System.Drawing.Size(230, 6);
            // 
            // MenuItemInsertHyperlink
            // 
            this.MenuItemInsertHyperlink.Image = global::HtmlEditor.Properties.Resources.hyperlink16;
            this.MenuItemInsertHyperlink.Name = "MenuItemInsertHyperlink";
            this.MenuItemInsertHyperlink.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertHyperlink.Text = "&Hyperlink...";
            this.MenuItemInsertHyperlink.Click += new System.EventHandler(this.MenuItemInsertHyperlink_Click);
            // 
            // MenuItemInsertHyperlinkRelative
            // 
            this.MenuItemInsertHyperlinkRelative.Name = "MenuItemInsertHyperlinkRelative";
            this.MenuItemInsertHyperlinkRelative.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertHyperlinkRelative.Text = "Hyperlink &relative...";
            this.MenuItemInsertHyperlinkRelative.Visible = false;
            this.MenuItemInsertHyperlinkRelative.Click += new System.EventHandler(this.MenuItemInsertHyperlinkRelative_Click);
            // 
            // MenuItemInsertHyperlinkToBookmark
            // 
            this.MenuItemInsertHyperlinkToBookmark.Name = "MenuItemInsertHyperlinkToBookmark";
            this.MenuItemInsertHyperlinkToBookmark.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertHyperlinkToBookmark.Text = "H&yperlink to local bookmark...";
            this.MenuItemInsertHyperlinkToBookmark.Click += new System.EventHandler(this.MenuItemInsertHyperlinkToBookmark_Click);
            // 
            // MenuInsertSeparator2
            // 
            this.MenuInsertSeparator2.Name = "MenuInsertSeparator2";
            this.MenuInsertSeparator2.Size = new System.Drawing.Size(230, 6);
            // 
            // MenuItemInsertBookmark
            // 
            this.MenuItemInsertBookmark.Name = "MenuItemInsertBookmark";
            this.MenuItemInsertBookmark.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertBookmark.Text = "B&ookmark...";
            this.MenuItemInsertBookmark.Click += new System.EventHandler(this.MenuItemInsertBookmark_Click);
            // 
            // MenuItemInsertSymbol
            // 
            this.MenuItemInsertSymbol.Image = global::HtmlEditor.Properties.Resources.symbol16;
            this.MenuItemInsertSymbol.Name = "MenuItemInsertSymbol";
            this.MenuItemInsertSymbol.Size = new System.Drawing.Size(233, 22);
            this.MenuItemInsertSymbol.Text = "Sy&mbol";
            this.MenuItemInsertSymbol.Click += new System.EventHandler(this.MenuItemInsertSymbol_Click);
            // 
            // MenuItemFormat
            // 
            this.MenuItemFormat.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemFormatStyle,
            this.MenuItemFormatFont,
            this.MenuItemFormatParagraph,
            this.MenuItemFormatClear,
            this.MenuFormatSeparator1,
            this.MenuItemFormatPictureProperties});
            this.MenuItemFormat.Name = "MenuItemFormat";
            this.MenuItemFormat.Size = new System.Drawing.Size(57, 20);
            this.MenuItemFormat.Text = "F&ormat";
            this.MenuItemFormat.DropDownOpening += new System.EventHandler(this.MenuItemFormat_DropDownOpening);
            // 
            // MenuItemFormatStyle
            // 
            this.MenuItemFormatStyle.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemFormatStyle1,
            this.MenuItemFormatStyle2,
            this.MenuItemFormatStyle3,
            this.MenuItemFormatStyle4});
            this.MenuItemFormatStyle.Name = "MenuItemFormatStyle";
            this.MenuItemFormatStyle.Size = new System.Drawing.Size(176, 22);
            this.MenuItemFormatStyle.Text = "&Style";
            this.MenuItemFormatStyle.DropDownOpening += new System.EventHandler(this.MenuItemFormatStyle_DropDownOpening);
            // 
            // MenuItemFormatStyle1
            // 
            this.MenuItemFormatStyle1.Name = "MenuItemFormatStyle1";
            this.MenuItemFormatStyle1.Size = new System.Drawing.Size(105, 22);
            this.MenuItemFormatStyle1.Text = "Style1";
            this.MenuItemFormatStyle1.Click += new System.EventHandler(this.MenuItemFormatStyle1_Click);
            // 
            // MenuItemFormatStyle2
            // 
            this.MenuItemFormatStyle2.Name = "MenuItemFormatStyle2";
            this.MenuItemFormatStyle2.Size = new System.Drawing.Size(105, 22);
            this.MenuItemFormatStyle2.Text = "Style2";
            this.MenuItemFormatStyle2.Click += new System.EventHandler(this.MenuItemFormatStyle2_Click);
            // 
            // MenuItemFormatStyle3
            // 
            this.MenuItemFormatStyle3.Name = "MenuItemFormatStyle3";
            this.MenuItemFormatStyle3.Size = new System.Drawing.Size(105, 22);
            this.MenuItemFormatStyle3.Text = "Style3";
            this.MenuItemFormatStyle3.Click += new System.EventHandler(this.MenuItemFormatStyle3_Click);
            // 
            // MenuItemFormatStyle4
            // 
            this.MenuItemFormatStyle4.Name = "MenuItemFormatStyle4";
            this.MenuItemFormatStyle4.Size = new System.Drawing.Size(105, 22);
            this.MenuItemFormatStyle4.Text = "Style4";
            this.MenuItemFormatStyle4.Click += new System.EventHandler(this.MenuItemFormatStyle4_Click);
            // 
            // MenuItemFormatFont
            // 
            this.MenuItemFormatFont.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemFontDialog,
            this.MenuItemFontBold,
            this.MenuItemFontItalic,
            this.MenuItemFontUnderline,
            this.MenuItemFontStrikethrough,
            this.MenuItemFontSubscript,
            this.MenuItemFontSuperscript,
            this.MenuItemFontGrow,
            this.MenuItemFontShrink,
            this.MenuItemFontColor,
            this.MenuItemFontHighlightColor});
            this.MenuItemFormatFont.Name = "MenuItemFormatFont";
            this.MenuItemFormatFont.Size = new System.Drawing.Size(176, 22);
            this.MenuItemFormatFont.Text = "&Font";
            this.MenuItemFormatFont.DropDownOpening += new System.EventHandler(this.MenuItemFormatFont_DropDownOpening);
            // 
            // MenuItemFontDialog
            // 
            this.MenuItemFontDialog.Image = global::HtmlEditor.Properties.Resources.fontdialog16;
            this.MenuItemFontDialog.Name = "MenuItemFontDialog";
            this.MenuItemFontDialog.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontDialog.Text = "Font &Dialog...";
            this.MenuItemFontDialog.Click += new System.EventHandler(this.MenuItemFontDialog_Click);
            // 
            // MenuItemFontBold
            // 
            this.MenuItemFontBold.Image = global::HtmlEditor.Properties.Resources.bold16;
            this.MenuItemFontBold.Name = "MenuItemFontBold";
            this.MenuItemFontBold.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontBold.Text = "&Bold";
            this.MenuItemFontBold.Click += new System.EventHandler(this.MenuItemFontBold_Click);
            // 
            // MenuItemFontItalic
            // 
            this.MenuItemFontItalic.Image = global::HtmlEditor.Properties.Resources.italic16;
            this.MenuItemFontItalic.Name = "MenuItemFontItalic";
            this.MenuItemFontItalic.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontItalic.Text = "&Italic";
            this.MenuItemFontItalic.Click += new System.EventHandler(this.MenuItemFontItalic_Click);
            // 
            // MenuItemFontUnderline
            // 
            this.MenuItemFontUnderline.Image = global::HtmlEditor.Properties.Resources.underline16;
            this.MenuItemFontUnderline.Name = "MenuItemFontUnderline";
            this.MenuItemFontUnderline.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontUnderline.Text = "&Underline";
            this.MenuItemFontUnderline.Click += new System.EventHandler(this.MenuItemFontUnderline_Click);
            // 
            // MenuItemFontStrikethrough
            // 
            this.MenuItemFontStrikethrough.Image = global::HtmlEditor.Properties.Resources.strikethru16;
            this.MenuItemFontStrikethrough.Name = "MenuItemFontStrikethrough";
            this.MenuItemFontStrikethrough.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontStrikethrough.Text = "&Strikethrough";
            this.MenuItemFontStrikethrough.Click += new System.EventHandler(this.MenuItemFontStrikethrough_Click);
            // 
            // MenuItemFontSubscript
            // 
            this.MenuItemFontSubscript.Image = global::HtmlEditor.Properties.Resources.subindex16;
            this.MenuItemFontSubscript.Name = "MenuItemFontSubscript";
            this.MenuItemFontSubscript.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontSubscript.Text = "Subscri&pt";
            this.MenuItemFontSubscript.Click += new System.EventHandler(this.MenuItemFontSubscript_Click);
            // 
            // MenuItemFontSuperscript
            // 
            this.MenuItemFontSuperscript.Image = global::HtmlEditor.Properties.Resources.superindex16;
            this.MenuItemFontSuperscript.Name = "MenuItemFontSuperscript";
            this.MenuItemFontSuperscript.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontSuperscript.Text = "Superscrip&t";
            this.MenuItemFontSuperscript.Click += new System.EventHandler(this.MenuItemFontSuperscript_Click);
            // 
            // MenuItemFontGrow
            // 
            this.MenuItemFontGrow.Image = global::HtmlEditor.Properties.Resources.fontsizeincrease16;
            this.MenuItemFontGrow.Name = "MenuItemFontGrow";
            this.MenuItemFontGrow.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontGrow.Text = "&Grow";
            this.MenuItemFontGrow.Click += new System.EventHandler(this.MenuItemFontGrow_Click);
            // 
            // MenuItemFontShrink
            // 
            this.MenuItemFontShrink.Image = global::HtmlEditor.Properties.Resources.fontsizedecrease16;
            this.MenuItemFontShrink.Name = "MenuItemFontShrink";
            this.MenuItemFontShrink.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontShrink.Text = "S&hrink";
            this.MenuItemFontShrink.Click += new System.EventHandler(this.MenuItemFontShrink_Click);
            // 
            // MenuItemFontColor
            // 
            this.MenuItemFontColor.Image = global::HtmlEditor.Properties.Resources.fontcolor16;
            this.MenuItemFontColor.Name = "MenuItemFontColor";
            this.MenuItemFontColor.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontColor.Text = "Font &Color";
            this.MenuItemFontColor.Click += new System.EventHandler(this.MenuItemFontColor_Click);
            // 
            // MenuItemFontHighlightColor
            // 
            this.MenuItemFontHighlightColor.Image = global::HtmlEditor.Properties.Resources.hilight16;
            this.MenuItemFontHighlightColor.Name = "MenuItemFontHighlightColor";
            this.MenuItemFontHighlightColor.Size = new System.Drawing.Size(156, 22);
            this.MenuItemFontHighlightColor.Text = "H&ighlight Color";
            this.MenuItemFontHighlightColor.Click += new System.EventHandler(this.MenuItemFontHighlightColor_Click);
            // 
            // MenuItemFormatParagraph
            // 
            this.MenuItemFormatParagraph.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemParagraphOrderedList,
            this.MenuItemParagraphUnorderedList,
            this.MenuParagraphSeparator1,
            this.MenuItemParagraphDecreaseIndent,
            this.MenuItemParagraphIncreaseIndent,
            this.MenuParagraphSeparator2,
            this.MenuItemParagraphJustifyLeft,
            this.MenuItemParagraphJustifyCenter,
            this.MenuItemParagraphJustifyRight,
            this.MenuParagraphSeparator3,
            this.MenuItemParagraphShading,
            this.MenuItemParagraphBorders});
            this.MenuItemFormatParagraph.Name = "MenuItemFormatParagraph";
            this.MenuItemFormatParagraph.Size = new System.Drawing.Size(176, 22);
            this.MenuItemFormatParagraph.Text = "&Paragraph";
            this.MenuItemFormatParagraph.DropDownOpening += new System.EventHandler(this.MenuItemFormatParagraph_DropDownOpening);
            // 
            // MenuItemParagraphOrderedList
            // 
            this.MenuItemParagraphOrderedList.Image = global::HtmlEditor.Properties.Resources.orderedlist16;
            this.MenuItemParagraphOrderedList.Name = "MenuItemParagraphOrderedList";
            this.MenuItemParagraphOrderedList.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphOrderedList.Text = "&Ordered List";
            this.MenuItemParagraphOrderedList.Click += new System.EventHandler(this.MenuItemParagraphOrderedList_Click);
            // 
            // MenuItemParagraphUnorderedList
            // 
            this.MenuItemParagraphUnorderedList.Image = global::HtmlEditor.Properties.Resources.unorderedlist16;
            this.MenuItemParagraphUnorderedList.Name = "MenuItemParagraphUnorderedList";
            this.MenuItemParagraphUnorderedList.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphUnorderedList.Text = "&Unordered List";
            this.MenuItemParagraphUnorderedList.Click += new System.EventHandler(this.MenuItemParagraphUnorderedList_Click);
            // 
            // MenuParagraphSeparator1
            // 
            this.MenuParagraphSeparator1.Name = "MenuParagraphSeparator1";
            this.MenuParagraphSeparator1.Size = new System.Drawing.Size(155, 6);
            // 
            // MenuItemParagraphDecreaseIndent
            // 
            this.MenuItemParagraphDecreaseIndent.Image = global::HtmlEditor.Properties.Resources.indentdecrease16;
            this.MenuItemParagraphDecreaseIndent.Name = "MenuItemParagraphDecreaseIndent";
            this.MenuItemParagraphDecreaseIndent.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphDecreaseIndent.Text = "&Decrease Indent";
            this.MenuItemParagraphDecreaseIndent.Click += new System.EventHandler(this.MenuItemParagraphDecreaseIndent_Click);
            // 
            // MenuItemParagraphIncreaseIndent
            // 
            this.MenuItemParagraphIncreaseIndent.Image = global::HtmlEditor.Properties.Resources.indentincrease16;
            this.MenuItemParagraphIncreaseIndent.Name = "MenuItemParagraphIncreaseIndent";
            this.MenuItemParagraphIncreaseIndent.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphIncreaseIndent.Text = "&Increase Indent";
            this.MenuItemParagraphIncreaseIndent.Click += new System.EventHandler(this.MenuItemParagraphIncreaseIndent_Click);
            // 
            // MenuParagraphSeparator2
            // 
            this.MenuParagraphSeparator2.Name = "MenuParagraphSeparator2";
            this.MenuParagraphSeparator2.Size = new System.Drawing.Size(155, 6);
            // 
            // MenuItemParagraphJustifyLeft
            // 
            this.MenuItemParagraphJustifyLeft.Image = global::HtmlEditor.Properties.Resources.textalignleft16;
            this.MenuItemParagraphJustifyLeft.Name = "MenuItemParagraphJustifyLeft";
            this.MenuItemParagraphJustifyLeft.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphJustifyLeft.Text = "Justify &Left";
            this.MenuItemParagraphJustifyLeft.Click += new System.EventHandler(this.MenuItemParagraphJustifyLeft_Click);
            // 
            // MenuItemParagraphJustifyCenter
            // 
            this.MenuItemParagraphJustifyCenter.Image = global::HtmlEditor.Properties.Resources.textaligncenter16;
            this.MenuItemParagraphJustifyCenter.Name = "MenuItemParagraphJustifyCenter";
            this.MenuItemParagraphJustifyCenter.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphJustifyCenter.Text = "Justify &Center";
            this.MenuItemParagraphJustifyCenter.Click += new System.EventHandler(this.MenuItemParagraphJustifyCenter_Click);
            // 
            // MenuItemParagraphJustifyRight
            // 
            this.MenuItemParagraphJustifyRight.Image = global::HtmlEditor.Properties.Resources.textalignright16;
            this.MenuItemParagraphJustifyRight.Name = "MenuItemParagraphJustifyRight";
            this.MenuItemParagraphJustifyRight.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphJustifyRight.Text = "Justify &Right";
            this.MenuItemParagraphJustifyRight.Click += new System.EventHandler(this.MenuItemParagraphJustifyRight_Click);
            // 
            // MenuParagraphSeparator3
            // 
            this.MenuParagraphSeparator3.Name = "MenuParagraphSeparator3";
            this.MenuParagraphSeparator3.Size = new System.Drawing.Size(155, 6);
            // 
            // MenuItemParagraphShading
            // 
            this.MenuItemParagraphShading.Image = global::HtmlEditor.Properties.Resources.Shading16;
            this.MenuItemParagraphShading.Name = "MenuItemParagraphShading";
            this.MenuItemParagraphShading.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphShading.Text = "&Shading";
            this.MenuItemParagraphShading.Click += new System.EventHandler(this.MenuItemParagraphShading_Click);
            // 
            // MenuItemParagraphBorders
            // 
            this.MenuItemParagraphBorders.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemBorderBottom,
            this.MenuItemBorderTop,
            this.MenuItemBorderLeft,
            this.MenuItemBorderRight,
            this.MenuBordersSeparator1,
            this.MenuItemBorderOutside,
            this.MenuItemBorderNo});
            this.MenuItemParagraphBorders.Name = "MenuItemParagraphBorders";
            this.MenuItemParagraphBorders.Size = new System.Drawing.Size(158, 22);
            this.MenuItemParagraphBorders.Text = "&Borders";
            this.MenuItemParagraphBorders.DropDownOpening += new System.EventHandler(this.MenuItemParagraphBorders_DropDownOpening);
            // 
            // MenuItemBorderBottom
            // 
            this.MenuItemBorderBottom.Image = global::HtmlEditor.Properties.Resources.borderbottom16;
            this.MenuItemBorderBottom.Name = "MenuItemBorderBottom";
            this.MenuItemBorderBottom.Size = new System.Drawing.Size(158, 22);
            this.MenuItemBorderBottom.Text = "&Bottom Border";
            this.MenuItemBorderBottom.Click += new System.EventHandler(this.MenuItemBorderBottom_Click);
            // 
            // MenuItemBorderTop
            // 
            this.MenuItemBorderTop.Image = global::HtmlEditor.Properties.Resources.bordertop16;
            this.MenuItemBorderTop.Name = "MenuItemBorderTop";
            this.MenuItemBorderTop.Size = new System.Drawing.Size(158, 22);
            this.MenuItemBorderTop.Text = "&Top Border";
            this.MenuItemBorderTop.Click += new System.EventHandler(this.MenuItemBorderTop_Click);
            // 
            // MenuItemBorderLeft
            // 
            this.MenuItemBorderLeft.Image = global::HtmlEditor.Properties.Resources.borderleft16;
            this.MenuItemBorderLeft.Name = "MenuItemBorderLeft";
            this.MenuItemBorderLeft.Size = new System.Drawing.Size(158, 22);
            this.MenuItemBorderLeft.Text = "&Left Border";
            this.MenuItemBorderLeft.Click += new System.EventHandler(this.MenuItemBorderLeft_Click);
            // 
            // MenuItemBorderRight
            // 
            this.MenuItemBorderRight.Image = global::HtmlEditor.Properties.Resources.borderright16;
            this.MenuItemBorderRight.Name = "MenuItemBorderRight";
            this.MenuItemBorderRight.Size = new System.Drawing.Size(158, 22);
            this.MenuItemBorderRight.Text = "&Right Border";
            this.MenuItemBorderRight.Click += new System.EventHandler(this.MenuItemBorderRight_Click);
            // 
            // MenuBordersSeparator1
            // 
            this.MenuBordersSeparator1.Name = "MenuBordersSeparator1";
            this.MenuBordersSeparator1.Size = new System.Drawing.Size(155, 6);
            // 
            // MenuItemBorderOutside
            // 
            this.MenuItemBorderOutside.Image = global::HtmlEditor.Properties.Resources.borderoutside16;
            this.MenuItemBorderOutside.Name = "MenuItemBorderOutside";
            this.MenuItemBorderOutside.Size = new System.Drawing.Size(158, 22);
            this.MenuItemBorderOutside.Text = "&Outside Borders";
            this.MenuItemBorderOutside.Click += new System.EventHandler(this.MenuItemBorderOutside_Click);
            // 
            // MenuItemBorderNo
            // 
            this.MenuItemBorderNo.Image = global::HtmlEditor.Properties.Resources.noborder16;
            this.MenuItemBorderNo.Name = "MenuItemBorderNo";
            this.MenuItemBorderNo.Size = new System.Drawing.Size(158, 22);
            this.MenuItemBorderNo.Text = "&No Border";
            this.MenuItemBorderNo.Click += new System.EventHandler(this.MenuItemBorderNo_Click);
            // 
            // MenuItemFormatClear
            // 
            this.MenuItemFormatClear.Image = global::HtmlEditor.Properties.Resources.eraseformat16;
            this.MenuItemFormatClear.Name = "MenuItemFormatClear";
            this.MenuItemFormatClear.Size = new System.Drawing.Size(176, 22);
            this.MenuItemFormatClear.Text = "&Clear Formattig";
            this.MenuItemFormatClear.Click += new System.EventHandler(this.MenuItemFormatClear_Click);
            // 
            // MenuFormatSeparator1
            // 
            this.MenuFormatSeparator1.Name = "MenuFormatSeparator1";
            this.MenuFormatSeparator1.Size = new System.Drawing.Size(173, 6);
            // 
            // MenuItemFormatPictureProperties
            // 
            this.MenuItemFormatPictureProperties.Name = "MenuItemFormatPictureProperties";
            this.MenuItemFormatPictureProperties.Size = new System.Drawing.Size(176, 22);
            this.MenuItemFormatPictureProperties.Text = "Picture Pr&operties...";
            this.MenuItemFormatPictureProperties.Click += new System.EventHandler(this.MenuItemFormatPictureProperties_Click);
            // 
            // MenuItemTools
            // 
            this.MenuItemTools.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemToolsSpelling});
            this.MenuItemTools.Name = "MenuItemTools";
            this.MenuItemTools.Size = new System.Drawing.Size(48, 20);
            this.MenuItemTools.Text = "&Tools";
            // 
            // MenuItemToolsSpelling
            // 
            this.MenuItemToolsSpelling.Image = global::HtmlEditor.Properties.Resources.SpellCheck16;
            this.MenuItemToolsSpelling.Name = "MenuItemToolsSpelling";
            this.MenuItemToolsSpelling.ShortcutKeys = System.Windows.Forms.Keys.F7;
            this.MenuItemToolsSpelling.Size = new System.Drawing.Size(135, 22);
            this.MenuItemToolsSpelling.Text = "&Spelling";
            this.MenuItemToolsSpelling.Click += new System.EventHandler(this.MenuItemToolsSpelling_Click);
            // 
            // MenuItemTable
            // 
            this.MenuItemTable.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemTableInsert,
            this.MenuItemTableDelete,
            this.MenuItemTableSelect,
            this.MenuItemTableModify,
            this.MenuTableSeparator1,
            this.MenuItemTableProperties,
            this.MenuItemCellProperties});
            this.MenuItemTable.Name = "MenuItemTable";
            this.MenuItemTable.Size = new System.Drawing.Size(48, 20);
            this.MenuItemTable.Text = "T&able";
            this.MenuItemTable.DropDownOpening += new System.EventHandler(this.MenuItemEditTable_DropDownOpening);
            // 
            // MenuItemTableInsert
            // 
            this.MenuItemTableInsert.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemTableInsertTable,
            this.MenuTableInsertSeparator1,
            this.MenuItemInsertColumnToTheLeft,
            this.MenuItemInsertColumnToTheRight,
            this.MenuTableInsertSeparator2,
            this.MenuItemInsertRowAbove,
            this.MenuItemInsertRowBelow,
            this.MenuTableInsertSeparator3,
            this.MenuItemInsertCellToTheLeft,
            this.MenuItemInsertCellToTheRight,
            this.MenuTableInsertSeparator4,
            this.MenuItemInsertCaption});
            this.MenuItemTableInsert.Name = "MenuItemTableInsert";
            this.MenuItemTableInsert.Size = new System.Drawing.Size(168, 22);
            this.MenuItemTableInsert.Text = "Insert";
            this.MenuItemTableInsert.DropDownOpening += new System.EventHandler(this.MenuItemInsert_DropDownOpening);
            // 
            // MenuItemTableInsertTable
            // 
            this.MenuItemTableInsertTable.Image = global::HtmlEditor.Properties.Resources.Table16;
            this.MenuItemTableInsertTable.Name = "MenuItemTableInsertTable";
            this.MenuItemTableInsertTable.Size = new System.Drawing.Size(182, 22);
            this.MenuItemTableInsertTable.Text = "&Table";
            this.MenuItemTableInsertTable.Click += new System.EventHandler(this.MenuItemTableInsertTable_Click);
            // 
            // MenuTableInsertSeparator1
            // 
            this.MenuTableInsertSeparator1.Name = "MenuTableInsertSeparator1";
            this.MenuTableInsertSeparator1.Size = new System.Drawing.Size(179, 6);
            // 
            // MenuItemInsertColumnToTheLeft
            // 
            this.MenuItemInsertColumnToTheLeft.Name = "MenuItemInsertColumnToTheLeft";
            this.MenuItemInsertColumnToTheLeft.Size = new System.Drawing.Size(182, 22);
            this.MenuItemInsertColumnToTheLeft.Text = "Column to the &Left";
            this.MenuItemInsertColumnToTheLeft.Click += new System.EventHandler(this.MenuItemInsertColumnToTheLeft_Click);
            // 
            // MenuItemInsertColumnToTheRight
            // 
            this.MenuItemInsertColumnToTheRight.Name = "MenuItemInsertColumnToTheRight";
            this.MenuItemInsertColumnToTheRight.Size = new System.Drawing.Size(182, 22);
            this.MenuItemInsertColumnToTheRight.Text = "Column to the &Right";
            this.MenuItemInsertColumnToTheRight.Click += new System.EventHandler(this.MenuItemInsertColumnToTheRight_Click);
            // 
            // MenuTableInsertSeparator2
            // 
            this.MenuTableInsertSeparator2.Name = "MenuTableInsertSeparator2";
            this.MenuTableInsertSeparator2.Size = new System.Drawing.Size(179, 6);
            // 
            // MenuItemInsertRowAbove
            // 
            this.MenuItemInsertRowAbove.Name = "MenuItemInsertRowAbove";
            this.MenuItemInsertRowAbove.Size = new System.Drawing.Size(182, 22);
            this.MenuItemInsertRowAbove.Text = "Row &Above";
            this.MenuItemInsertRowAbove.Click += new System.EventHandler(this.MenuItemInsertRowAbove_Click);
            // 
            // MenuItemInsertRowBelow
            // 
            this.MenuItemInsertRowBelow.Name = "MenuItemInsertRowBelow";
            this.MenuItemInsertRowBelow.Size = new System.Drawing.Size(182, 22);
            this.MenuItemInsertRowBelow.Text = "Row &Below";
            this.MenuItemInsertRowBelow.Click += new System.EventHandler(this.MenuItemInsertRowBelow_Click);
            // 
            // MenuTableInsertSeparator3
            // 
            this.MenuTableInsertSeparator3.Name = "MenuTableInsertSeparator3";
            this.MenuTableInsertSeparator3.Size = new System.Drawing.Size(179, 6);
            // 
            // MenuItemInsertCellToTheLeft
            // 
            this.MenuItemInsertCellToTheLeft.Name = "MenuItemInsertCellToTheLeft";
            this.MenuItemInsertCellToTheLeft.Size = new System.Drawing.Size(182, 22);
            this.MenuItemInsertCellToTheLeft.Text = "Cell to the Le&ft";
            this.MenuItemInsertCellToTheLeft.Click += new System.EventHandler(this.MenuItemInsertCellToTheLeft_Click);
            // 
            // MenuItemInsertCellToTheRight
            // 
            this.MenuItemInsertCellToTheRight.Name = "MenuItemInsertCellToTheRight";
            this.MenuItemInsertCellToTheRight.Size = new System.Drawing.Size(182, 22);
            this.MenuItemInsertCellToTheRight.Text = "Cell to the Rig&ht";
            this.MenuItemInsertCellToTheRight.Click += new System.EventHandler(this.MenuItemInsertCellToTheRight_Click);
            // 
            // MenuTableInsertSeparator4
            // 
            this.MenuTableInsertSeparator4.Name = "MenuTableInsertSeparator4";
            this.MenuTableInsertSeparator4.Size = new System.Drawing.Size(179, 6);
            // 
            // MenuItemInsertCaption
            // 
            this.MenuItemInsertCaption.AutoSize = false;
            this.MenuItemInsertCaption.Name = "MenuItemInsertCaption";
            this.MenuItemInsertCaption.Size = new System.Drawing.Size(169, 22);
            this.MenuItemInsertCaption.Text = "&Caption";
            this.MenuItemInsertCaption.Click += new System.EventHandler(this.MenuItemInsertCaption_Click);
            // 
            // MenuItemTableDelete
            // 
            this.MenuItemTableDelete.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemDeleteRows,
            this.MenuItemDeleteColumns,
            this.MenuItemDeleteCells,
            this.MenuItemDeleteCaption,
            this.MenuItemDeleteTable});
            this.MenuItemTableDelete.Name = "MenuItemTableDelete";
            this.MenuItemTableDelete.Size = new System.Drawing.Size(168, 22);
            this.MenuItemTableDelete.Text = "Delete";
            this.MenuItemTableDelete.DropDownOpening += new System.EventHandler(this.MenuItemDelete_DropDownOpening);
            // 
            // MenuItemDeleteRows
            // 
            this.MenuItemDeleteRows.Name = "MenuItemDeleteRows";
            this.MenuItemDeleteRows.Size = new System.Drawing.Size(122, 22);
            this.MenuItemDeleteRows.Text = "Rows";
            this.MenuItemDeleteRows.Click += new System.EventHandler(this.MenuItemDeleteRows_Click);
            // 
            // MenuItemDeleteColumns
            // 
            this.MenuItemDeleteColumns.Name = "MenuItemDeleteColumns";
            this.MenuItemDeleteColumns.Size = new System.Drawing.Size(122, 22);
            this.MenuItemDeleteColumns.Text = "Columns";
            this.MenuItemDeleteColumns.Click += new System.EventHandler(this.MenuItemDeleteColumns_Click);
            // 
            // MenuItemDeleteCells
            // 
            this.MenuItemDeleteCells.Name = "MenuItemDeleteCells";
            this.MenuItemDeleteCells.Size = new System.Drawing.Size(122, 22);
            this.MenuItemDeleteCells.Text = "Cells";
            this.MenuItemDeleteCells.Click += new System.EventHandler(this.MenuItemDeleteCells_Click);
            // 
            // MenuItemDeleteCaption
            // 
            this.MenuItemDeleteCaption.Name = "MenuItemDeleteCaption";
            this.MenuItemDeleteCaption.Size = new System.Drawing.Size(122, 22);
            this.MenuItemDeleteCaption.Text = "Caption";
            this.MenuItemDeleteCaption.Click += new System.EventHandler(this.MenuItemDeleteCaption_Click);
            // 
            // MenuItemDeleteTable
            // 
            this.MenuItemDeleteTable.Name = "MenuItemDeleteTable";
            this.MenuItemDeleteTable.Size = new System.Drawing.Size(122, 22);
            this.MenuItemDeleteTable.Text = "Table";
            this.MenuItemDeleteTable.Click += new System.EventHandler(this.MenuItemDeleteTable_Click);
            // 
            // MenuItemTableSelect
            // 
            this.MenuItemTableSelect.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemSelectTable,
            this.MenuItemSelectRow,
            this.MenuItemSelectColumn,
            this.MenuItemSelectCell});
            this.MenuItemTableSelect.Name = "MenuItemTableSelect";
            this.MenuItemTableSelect.Size = new System.Drawing.Size(168, 22);
            this.MenuItemTableSelect.Text = "Select";
            this.MenuItemTableSelect.DropDownOpening += new System.EventHandler(this.MenuItemSelect_DropDownOpening);
            // 
            // MenuItemSelectTable
            // 
            this.MenuItemSelectTable.Name = "MenuItemSelectTable";
            this.MenuItemSelectTable.Size = new System.Drawing.Size(117, 22);
            this.MenuItemSelectTable.Text = "Table";
            this.MenuItemSelectTable.Click += new System.EventHandler(this.MenuItemSelectTable_Click);
            // 
            // MenuItemSelectRow
            // 
            this.MenuItemSelectRow.Name = "MenuItemSelectRow";
            this.MenuItemSelectRow.Size = new System.Drawing.Size(117, 22);
            this.MenuItemSelectRow.Text = "Row";
            this.MenuItemSelectRow.Click += new System.EventHandler(this.MenuItemSelectRow_Click);
            // 
            // MenuItemSelectColumn
            // 
            this.MenuItemSelectColumn.Name = "MenuItemSelectColumn";
            this.MenuItemSelectColumn.Size = new System.Drawing.Size(117, 22);
            this.MenuItemSelectColumn.Text = "Column";
            this.MenuItemSelectColumn.Click += new System.EventHandler(this.MenuItemSelectColumn_Click);
            // 
            // MenuItemSelectCell
            // 
            this.MenuItemSelectCell.Name = "MenuItemSelectCell";
            this.MenuItemSelectCell.Size = new System.Drawing.Size(117, 22);
            this.MenuItemSelectCell.Text = "Cell";
            this.MenuItemSelectCell.Click += new System.EventHandler(this.MenuItemSelectCell_Click);
            // 
            // MenuItemTableModify
            // 
            this.MenuItemTableModify.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemSplitCells,
            this.MenuItemMergeCells});
            this.MenuItemTableModify.Name = "MenuItemTableModify";
            this.MenuItemTableModify.Size = new System.Drawing.Size(168, 22);
            this.MenuItemTableModify.Text = "Modify";
            this.MenuItemTableModify.DropDownOpening += new System.EventHandler(this.MenuItemTableModify_DropDownOpening);
            // 
            // MenuItemSplitCells
            // 
            this.MenuItemSplitCells.Name = "MenuItemSplitCells";
            this.MenuItemSplitCells.Size = new System.Drawing.Size(136, 22);
            this.MenuItemSplitCells.Text = "Split Cells";
            this.MenuItemSplitCells.Click += new System.EventHandler(this.MenuItemSplitCells_Click);
            // 
            // MenuItemMergeCells
            // 
            this.MenuItemMergeCells.Name = "MenuItemMergeCells";
            this.MenuItemMergeCells.Size = new System.Drawing.Size(136, 22);
            this.MenuItemMergeCells.Text = "Merge Cells";
            this.MenuItemMergeCells.Click += new System.EventHandler(this.MenuItemMergeCells_Click);
            // 
            // MenuTableSeparator1
            // 
            this.MenuTableSeparator1.Name = "MenuTableSeparator1";
            this.MenuTableSeparator1.Size = new System.Drawing.Size(165, 6);
            // 
            // MenuItemTableProperties
            // 
            this.MenuItemTableProperties.Name = "MenuItemTableProperties";
            this.MenuItemTableProperties.Size = new System.Drawing.Size(168, 22);
            this.MenuItemTableProperties.Text = "Table Properties...";
            this.MenuItemTableProperties.Click += new System.EventHandler(this.MenuItemTableProperties_Click);
            // 
            // MenuItemCellProperties
            // 
            this.MenuItemCellProperties.Name = "MenuItemCellProperties";
            this.MenuItemCellProperties.Size = new System.Drawing.Size(168, 22);
            this.MenuItemCellProperties.Text = "Cell Properties...";
            this.MenuItemCellProperties.Click += new System.EventHandler(this.MenuItemCellProperties_Click);
            // 
            // menuEditor
            // 
            this.menuEditor.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemFile,
            this.MenuItemEdit,
            this.MenuItemView,
            this.MenuItemInsert,
            this.MenuItemFormat,
            this.MenuItemTools,
            this.MenuItemTable,
            this.MenuItemHelp});
            this.menuEditor.Location = new System.Drawing.Point(0, 0);
            this.menuEditor.Name = "menuEditor";
            this.menuEditor.Size = new System.Drawing.Size(825, 24);
            this.menuEditor.TabIndex = 1;
            this.menuEditor.Text = "Menu";
            // 
            // MenuItemView
            // 
            this.MenuItemView.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemViewDesign,
            this.MenuItemViewCode,
            this.MenuItemViewPreview,
            this.MenuItemViewSeparator1,
            this.MenuItemViewStatusbar,
            this.MenuItemViewSeparator2,
            this.MenuItemViewWordWrap,
            this.MenuItemViewSeparator3,
            this.MenuItemViewFoldLevel,
            this.MenuItemViewUnfoldLevel,
            this.MenuItemViewFoldAll,
            this.MenuItemViewUnfoldAll,
            this.MenuItemViewSeparator4,
            this.MenuItemViewNavigateForvard,
            this.MenuItemViewNavigateBackward});
            this.MenuItemView.Name = "MenuItemView";
            this.MenuItemView.Size = new System.Drawing.Size(44, 20);
            this.MenuItemView.Text = "&View";
            this.MenuItemView.DropDownOpening += new System.EventHandler(this.MenuItemView_DropDownOpening);
            // 
            // MenuItemViewDesign
            // 
            this.MenuItemViewDesign.Image = global::HtmlEditor.Properties.Resources.HTMLPage16;
            this.MenuItemViewDesign.Name = "MenuItemViewDesign";
            this.MenuItemViewDesign.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewDesign.Text = "&Design";
            this.MenuItemViewDesign.Click += new System.EventHandler(this.MenuItemViewDesign_Click);
            // 
            // MenuItemViewCode
            // 
            this.MenuItemViewCode.Image = global::HtmlEditor.Properties.Resources.code16;
            this.MenuItemViewCode.Name = "MenuItemViewCode";
            this.MenuItemViewCode.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewCode.Text = "&Code";
            this.MenuItemViewCode.Click += new System.EventHandler(this.MenuItemViewCode_Click);
            // 
            // MenuItemViewPreview
            // 
            this.MenuItemViewPreview.Image = global::HtmlEditor.Properties.Resources.preview16;
            this.MenuItemViewPreview.Name = "MenuItemViewPreview";
            this.MenuItemViewPreview.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewPreview.Text = "&Preview";
            this.MenuItemViewPreview.Click += new System.EventHandler(this.MenuItemViewPreview_Click);
            // 
            // MenuItemViewSeparator1
            // 
            this.MenuItemViewSeparator1.Name = "MenuItemViewSeparator1";
            this.MenuItemViewSeparator1.Size = new System.Drawing.Size(172, 6);
            // 
            // MenuItemViewStatusbar
            // 
            this.MenuItemViewStatusbar.Name = "MenuItemViewStatusbar";
            this.MenuItemViewStatusbar.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewStatusbar.Text = "&Status Bar";
            this.MenuItemViewStatusbar.Click += new System.EventHandler(this.MenuItemViewStatusbar_Click);
            // 
            // MenuItemViewSeparator2
            // 
            this.MenuItemViewSeparator2.Name = "MenuItemViewSeparator2";
            this.MenuItemViewSeparator2.Size = new System.Drawing.Size(172, 6);
            // 
            // MenuItemViewWordWrap
            // 
            this.MenuItemViewWordWrap.Name = "MenuItemViewWordWrap";
            this.MenuItemViewWordWrap.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewWordWrap.Text = "&Word Wrap";
            this.MenuItemViewWordWrap.Click += new System.EventHandler(this.MenuItemViewWordWrap_Click);
            // 
            // MenuItemViewSeparator3
            // 
            this.MenuItemViewSeparator3.Name = "MenuItemViewSeparator3";
            this.MenuItemViewSeparator3.Size = new System.Drawing.Size(172, 6);
            // 
            // MenuItemViewFoldLevel
            // 
            this.MenuItemViewFoldLevel.Name = "MenuItemViewFoldLevel";
            this.MenuItemViewFoldLevel.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewFoldLevel.Text = "&Fold Level";
            this.MenuItemViewFoldLevel.Visible = false;
            // 
            // MenuItemViewUnfoldLevel
            // 
            this.MenuItemViewUnfoldLevel.Name = "MenuItemViewUnfoldLevel";
            this.MenuItemViewUnfoldLevel.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewUnfoldLevel.Text = "&Unfold Level";
            this.MenuItemViewUnfoldLevel.Visible = false;
            // 
            // MenuItemViewFoldAll
            // 
            this.MenuItemViewFoldAll.Name = "MenuItemViewFoldAll";
            this.MenuItemViewFoldAll.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewFoldAll.Text = "F&old All";
            this.MenuItemViewFoldAll.Click += new System.EventHandler(this.MenuItemViewFoldAll_Click);
            // 
            // MenuItemViewUnfoldAll
            // 
            this.MenuItemViewUnfoldAll.Name = "MenuItemViewUnfoldAll";
            this.MenuItemViewUnfoldAll.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewUnfoldAll.Text = "U&nfold All";
            this.MenuItemViewUnfoldAll.Click += new System.EventHandler(this.MenuItemViewUnfoldAll_Click);
            // 
            // MenuItemViewSeparator4
            // 
            this.MenuItemViewSeparator4.Name = "MenuItemViewSeparator4";
            this.MenuItemViewSeparator4.Size = new System.Drawing.Size(172, 6);
            // 
            // MenuItemViewNavigateForvard
            // 
            this.MenuItemViewNavigateForvard.Name = "MenuItemViewNavigateForvard";
            this.MenuItemViewNavigateForvard.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewNavigateForvard.Text = "Navigate &Forward";
            this.MenuItemViewNavigateForvard.Click += new System.EventHandler(this.MenuItemViewNavigateForvard_Click);
            // 
            // MenuItemViewNavigateBackward
            // 
            this.MenuItemViewNavigateBackward.Name = "MenuItemViewNavigateBackward";
            this.MenuItemViewNavigateBackward.Size = new System.Drawing.Size(175, 22);
            this.MenuItemViewNavigateBackward.Text = "Navigate &Backward";
            this.MenuItemViewNavigateBackward.Click += new System.EventHandler(this.MenuItemViewNavigateBackward_Click);
            // 
            // MenuItemHelp
            // 
            this.MenuItemHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemHelpAbout});
            this.MenuItemHelp.Name = "MenuItemHelp";
            this.MenuItemHelp.Size = new System.Drawing.Size(44, 20);
            this.MenuItemHelp.Text = "&Help";
            // 
            // MenuItemHelpAbout
            // 
            this.MenuItemHelpAbout.Name = "MenuItemHelpAbout";
            this.MenuItemHelpAbout.Size = new System.Drawing.Size(116, 22);
            this.MenuItemHelpAbout.Text = "&About...";
            this.MenuItemHelpAbout.Click += new System.EventHandler(this.MenuItemHelpAbout_Click);
            // 
            // contextMenu
            // 
            this.contextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.contextMenuItemCut,
            this.contextMenuItemCopy,
            this.contextMenuItemPaste,
            this.contextMenuSeparator1,
            this.contextMenuItemInsertRow,
            this.contextMenuItemInsertColumn,
            this.contextMenuItemDeleteRows,
            this.contextMenuItemDeleteColumns,
            this.contextMenuItemDeleteCells,
            this.contextMenuItemSplitCells,
            this.contextMenuItemMergeCells,
            this.contextMenuSeparator2,
            this.contextMenuItemTableProperties,
            this.contextMenuItemCellProperties,
            this.contextMenuSeparator3,
            this.contextMenuItemFont,
            this.contextMenuItemImagProperties});
            this.contextMenu.Name = "contextMenu";
            this.contextMenu.Size = new System.Drawing.Size(172, 330);
            this.contextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenu_Opening);
            // 
            // contextMenuItemCut
            // 
            this.contextMenuItemCut.Name = "contextMenuItemCut";
            this.contextMenuItemCut.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemCut.Text = "Cu&t";
            this.contextMenuItemCut.Click += new System.EventHandler(this.MenuItemEditCut_Click);
            // 
            // contextMenuItemCopy
            // 
            this.contextMenuItemCopy.Name = "contextMenuItemCopy";
            this.contextMenuItemCopy.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemCopy.Text = "&Copy";
            this.contextMenuItemCopy.Click += new System.EventHandler(this.MenuItemEditCopy_Click);
            // 
            // contextMenuItemPaste
            // 
            this.contextMenuItemPaste.Name = "contextMenuItemPaste";
            this.contextMenuItemPaste.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemPaste.Text = "&Paste";
            this.contextMenuItemPaste.Click += new System.EventHandler(this.MenuItemEditPaste_Click);
            // 
            // contextMenuSeparator1
            // 
            this.contextMenuSeparator1.Name = "contextMenuSeparator1";
            this.contextMenuSeparator1.Size = new System.Drawing.Size(168, 6);
            // 
            // contextMenuItemInsertRow
            // 
            this.contextMenuItemInsertRow.Name = "contextMenuItemInsertRow";
            this.contextMenuItemInsertRow.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemInsertRow.Text = "Insert &Row";
            this.contextMenuItemInsertRow.Click += new System.EventHandler(this.MenuItemInsertRowAbove_Click);
            // 
            // contextMenuItemInsertColumn
            // 
            this.contextMenuItemInsertColumn.Name = "contextMenuItemInsertColumn";
            this.contextMenuItemInsertColumn.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemInsertColumn.Text = "Insert Colu&mn";
            this.contextMenuItemInsertColumn.Click += new System.EventHandler(this.MenuItemInsertColumnToTheLeft_Click);
            // 
            // contextMenuItemDeleteRows
            // 
            this.contextMenuItemDeleteRows.Name = "contextMenuItemDeleteRows";
            this.contextMenuItemDeleteRows.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemDeleteRows.Text = "Delete Ro&ws";
            this.contextMenuItemDeleteRows.Click += new System.EventHandler(this.MenuItemDeleteRows_Click);
            // 
            // contextMenuItemDeleteColumns
            // 
            this.contextMenuItemDeleteColumns.Name = "contextMenuItemDeleteColumns";
            this.contextMenuItemDeleteColumns.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemDeleteColumns.Text = "Delete Colum&ns";
            this.contextMenuItemDeleteColumns.Click += new System.EventHandler(this.MenuItemDeleteColumns_Click);
            // 
            // contextMenuItemDeleteCells
            // 
            this.contextMenuItemDeleteCells.Name = "contextMenuItemDeleteCells";
            this.contextMenuItemDeleteCells.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemDeleteCells.Text = "Delete C&ells";
            this.contextMenuItemDeleteCells.Click += new System.EventHandler(this.MenuItemDeleteCells_Click);
            // 
            // contextMenuItemSplitCells
            // 
            this.contextMenuItemSplitCells.Name = "contextMenuItemSplitCells";
            this.contextMenuItemSplitCells.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemSplitCells.Text = "&Split Cells";
            this.contextMenuItemSplitCells.Click += new System.EventHandler(this.MenuItemSplitCells_Click);
            // 
            // contextMenuItemMergeCells
            // 
            this.contextMenuItemMergeCells.Name = "contextMenuItemMergeCells";
            this.contextMenuItemMergeCells.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemMergeCells.Text = "&Merge Cells";
            this.contextMenuItemMergeCells.Click += new System.EventHandler(this.MenuItemMergeCells_Click);
            // 
            // contextMenuSeparator2
            // 
            this.contextMenuSeparator2.Name = "contextMenuSeparator2";
            this.contextMenuSeparator2.Size = new System.Drawing.Size(168, 6);
            // 
            // contextMenuItemTableProperties
            // 
            this.contextMenuItemTableProperties.Name = "contextMenuItemTableProperties";
            this.contextMenuItemTableProperties.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemTableProperties.Text = "Ta&ble Properties...";
            this.contextMenuItemTableProperties.Click += new System.EventHandler(this.MenuItemTableProperties_Click);
            // 
            // contextMenuItemCellProperties
            // 
            this.contextMenuItemCellProperties.Name = "contextMenuItemCellProperties";
            this.contextMenuItemCellProperties.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemCellProperties.Text = "Ce&ll Properties...";
            this.contextMenuItemCellProperties.Click += new System.EventHandler(this.MenuItemCellProperties_Click);
            // 
            // contextMenuSeparator3
            // 
            this.contextMenuSeparator3.Name = "contextMenuSeparator3";
            this.contextMenuSeparator3.Size = new System.Drawing.Size(168, 6);
            // 
            // contextMenuItemFont
            // 
            this.contextMenuItemFont.Name = "contextMenuItemFont";
            this.contextMenuItemFont.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemFont.Text = "&Font...";
            this.contextMenuItemFont.Click += new System.EventHandler(this.MenuItemFontDialog_Click);
            // 
            // contextMenuItemImagProperties
            // 
            this.contextMenuItemImagProperties.Name = "contextMenuItemImagProperties";
            this.contextMenuItemImagProperties.Size = new System.Drawing.Size(171, 22);
            this.contextMenuItemImagProperties.Text = "Picture Pr&operties...";
            this.contextMenuItemImagProperties.Click += new System.EventHandler(this.MenuItemFormatPictureProperties_Click);
            // 
            // statusStrip
            // 
            this.statusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.StatusLabelInfo});
            this.statusStrip.Location = new System.Drawing.Point(0, 380);
            this.statusStrip.Name = "statusStrip";
            this.statusStrip.Size = new System.Drawing.Size(825, 22);
            this.statusStrip.TabIndex = 4;
            this.statusStrip.Text = "statusStrip";
            // 
            // StatusLabelInfo
            // 
            this.StatusLabelInfo.Name = "StatusLabelInfo";
            this.StatusLabelInfo.Size = new System.Drawing.Size(43, 17);
            this.StatusLabelInfo.Text = "Design";
            // 
            // toolStripEdit
            // 
            this.toolStripEdit.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButtonNew,
            this.toolStripButtonOpen,
            this.toolStripButtonSave,
            this.toolStripButtonSaveAs,
            this.toolStripButtonPrintPreview,
            this.toolStripButtonPrint,
            this.toolStripSeparator1,
            this.toolStripButtonCut,
            this.toolStripButtonCopy,
            this.toolStripButtonPaste,
            this.toolStripButtonFind,
            this.toolStripButtonSpelling,
            this.toolStripSeparator2,
            this.toolStripButtonUndo,
            this.toolStripButtonRedo,
            this.toolStripSeparator3,
            this.toolStripButtonInsertImage,
            this.toolStripButtonInsertHyperlink,
            this.toolStripButtonInsertTable});
            this.toolStripEdit.Location = new System.Drawing.Point(0, 24);
            this.toolStripEdit.Name = "toolStripEdit";
            this.toolStripEdit.Size = new System.Drawing.Size(825, 25);
            this.toolStripEdit.TabIndex = 5;
            this.toolStripEdit.Text = "Edit";
            // 
            // toolStripButtonNew
            // 
            this.toolStripButtonNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonNew.Image = global::HtmlEditor.Properties.Resources.pageblank16;
            this.toolStripButtonNew.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonNew.Name = "toolStripButtonNew";
            this.toolStripButtonNew.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonNew.Text = "New";
            this.toolStripButtonNew.Click += new System.EventHandler(this.MenuItemFileNew_Click);
            // 
            // toolStripButtonOpen
            // 
            this.toolStripButtonOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonOpen.Image = global::HtmlEditor.Properties.Resources.open16;
            this.toolStripButtonOpen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonOpen.Name = "toolStripButtonOpen";
            this.toolStripButtonOpen.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonOpen.Text = "Open";
            this.toolStripButtonOpen.Click += new System.EventHandler(this.MenuItemFileOpen_Click);
            // 
            // toolStripButtonSave
            // 
            this.toolStripButtonSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonSave.Image = global::HtmlEditor.Properties.Resources.save16;
            this.toolStripButtonSave.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonSave.Name = "toolStripButtonSave";
            this.toolStripButtonSave.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonSave.Text = "Save";
            this.toolStripButtonSave.ToolTipText = "Save";
            this.toolStripButtonSave.Click += new System.EventHandler(this.MenuItemFileSave_Click);
            // 
            // toolStripButtonSaveAs
            // 
            this.toolStripButtonSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonSaveAs.Image = global::HtmlEditor.Properties.Resources.saveas16;
            this.toolStripButtonSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonSaveAs.Name = "toolStripButtonSaveAs";
            this.toolStripButtonSaveAs.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonSaveAs.Text = "Save As";
            this.toolStripButtonSaveAs.Click += new System.EventHandler(this.MenuItemFileSaveAs_Click);
            // 
            // toolStripButtonPrintPreview
            // 
            this.toolStripButtonPrintPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonPrintPreview.Image = global::HtmlEditor.Properties.Resources.printpreview16;
            this.toolStripButtonPrintPreview.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonPrintPreview.Name = "toolStripButtonPrintPreview";
            this.toolStripButtonPrintPreview.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonPrintPreview.Text = "Preview";
            this.toolStripButtonPrintPreview.Click += new System.EventHandler(this.MenuItemFilePrintPreview_Click);
            // 
            // toolStripButtonPrint
            // 
            this.toolStripButtonPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonPrint.Image = global::HtmlEditor.Properties.Resources.print16;
            this.toolStripButtonPrint.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonPrint.Name = "toolStripButtonPrint";
            this.toolStripButtonPrint.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonPrint.Text = "Print";
            this.toolStripButtonPrint.Click += new System.EventHandler(this.MenuItemFilePrint_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButtonCut
            // 
            this.toolStripButtonCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonCut.Image = global::HtmlEditor.Properties.Resources.cut16;
            this.toolStripButtonCut.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonCut.Name = "toolStripButtonCut";
            this.toolStripButtonCut.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonCut.Text = "Cut";
            this.toolStripButtonCut.Click += new System.EventHandler(this.MenuItemEditCut_Click);
            // 
            // toolStripButtonCopy
            // 
            this.toolStripButtonCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonCopy.Image = global::HtmlEditor.Properties.Resources.copy16;
            this.toolStripButtonCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonCopy.Name = "toolStripButtonCopy";
            this.toolStripButtonCopy.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonCopy.Text = "Copy";
            this.toolStripButtonCopy.Click += new System.EventHandler(this.MenuItemEditCopy_Click);
            // 
            // toolStripButtonPaste
            // 
            this.toolStripButtonPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonPaste.Image = global::HtmlEditor.Properties.Resources.paste16;
            this.toolStripButtonPaste.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonPaste.Name = "toolStripButtonPaste";
            this.toolStripButtonPaste.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonPaste.Text = "Paste";
            this.toolStripButtonPaste.Click += new System.EventHandler(this.MenuItemEditPaste_Click);
            // 
            // toolStripButtonFind
            // 
            this.toolStripButtonFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFind.Image = global::HtmlEditor.Properties.Resources.find16;
            this.toolStripButtonFind.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFind.Name = "toolStripButtonFind";
            this.toolStripButtonFind.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonFind.Text = "Find";
            this.toolStripButtonFind.Click += new System.EventHandler(this.MenuItemEditFind_Click);
            // 
            // toolStripButtonSpelling
            // 
            this.toolStripButtonSpelling.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonSpelling.Image = global::HtmlEditor.Properties.Resources.SpellCheck16;
            this.toolStripButtonSpelling.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonSpelling.Name = "toolStripButtonSpelling";
            this.toolStripButtonSpelling.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonSpelling.Text = "Spelling";
            this.toolStripButtonSpelling.Click += new System.EventHandler(this.MenuItemToolsSpelling_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButtonUndo
            // 
            this.toolStripButtonUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonUndo.Image = global::HtmlEditor.Properties.Resources.undo16;
            this.toolStripButtonUndo.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonUndo.Name = "toolStripButtonUndo";
            this.toolStripButtonUndo.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonUndo.Text = "Undo";
            this.toolStripButtonUndo.Click += new System.EventHandler(this.MenuItemEditUndo_Click);
            // 
            // toolStripButtonRedo
            // 
            this.toolStripButtonRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonRedo.Image = global::HtmlEditor.Properties.Resources.redo16;
            this.toolStripButtonRedo.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonRedo.Name = "toolStripButtonRedo";
            this.toolStripButtonRedo.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonRedo.Text = "Redo";
            this.toolStripButtonRedo.Click += new System.EventHandler(this.MenuItemEditRedo_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButtonInsertImage
            // 
            this.toolStripButtonInsertImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonInsertImage.Image = global::HtmlEditor.Properties.Resources.InsertPicture16;
            this.toolStripButtonInsertImage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonInsertImage.Name = "toolStripButtonInsertImage";
            this.toolStripButtonInsertImage.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonInsertImage.Text = "Insert Image";
            this.toolStripButtonInsertImage.Click += new System.EventHandler(this.MenuItemInsertPicture_Click);
            // 
            // toolStripButtonInsertHyperlink
            // 
            this.toolStripButtonInsertHyperlink.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonInsertHyperlink.Image = global::HtmlEditor.Properties.Resources.hyperlink16;
            this.toolStripButtonInsertHyperlink.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonInsertHyperlink.Name = "toolStripButtonInsertHyperlink";
            this.toolStripButtonInsertHyperlink.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonInsertHyperlink.Text = "Insert Hyperlink";
            this.toolStripButtonInsertHyperlink.Click += new System.EventHandler(this.MenuItemInsertHyperlink_Click);
            // 
            // toolStripButtonInsertTable
            // 
            this.toolStripButtonInsertTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonInsertTable.Image = global::HtmlEditor.Properties.Resources.Table16;
            this.toolStripButtonInsertTable.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonInsertTable.Name = "toolStripButtonInsertTable";
            this.toolStripButtonInsertTable.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonInsertTable.Text = "Insert Table";
            this.toolStripButtonInsertTable.Click += new System.EventHandler(this.MenuItemTableInsertTable_Click);
            // 
            // timer1
            // 
            this.timer1.Interval = 200;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // timer2
            // 
            this.timer2.Tick += new System.EventHandler(this.timer2_Tick);
            // 
            // htmlEditorControlHelper
            // 
            this.htmlEditorControlHelper.AllowDrop = true;
            this.htmlEditorControlHelper.Charset = "";
            this.htmlEditorControlHelper.ContainerControl = this;
            this.htmlEditorControlHelper.DefaultComposeSettings.BackColor = System.Drawing.Color.White;
            this.htmlEditorControlHelper.DefaultComposeSettings.DefaultFont = new System.Drawing.Font("Arial", 10F);
            this.htmlEditorControlHelper.DefaultComposeSettings.Enabled = false;
            this.htmlEditorControlHelper.DefaultComposeSettings.ForeColor = System.Drawing.Color.Black;
            this.htmlEditorControlHelper.DefaultPreamble = quavitra.EncodingType.Belarusian_Windows;
            this.htmlEditorControlHelper.Dirty = false;
            this.htmlEditorControlHelper.DocumentEncoding = quavitra.EncodingType.UTF8;
            this.htmlEditorControlHelper.Enabled = false;
            this.htmlEditorControlHelper.FileName = null;
            this.htmlEditorControlHelper.FormatBlock = "";
            this.htmlEditorControlHelper.IsAutoCompleteEnabled = true;
            this.htmlEditorControlHelper.IsLoaded = false;
            this.htmlEditorControlHelper.Location = new System.Drawing.Point(-1000, -1000);
            this.htmlEditorControlHelper.Name = "htmlEditorControlHelper";
            this.htmlEditorControlHelper.SelectionAlignment = HTMLayAlignment.Left;
            this.htmlEditorControlHelper.SelectionBackColor = System.Drawing.Color.Empty;
            this.htmlEditorControlHelper.SelectionBorderBottom = false;
            this.htmlEditorControlHelper.SelectionBorderLeft = false;
            this.htmlEditorControlHelper.SelectionBorderOutside = false;
            this.htmlEditorControlHelper.SelectionBorderRight = false;
            this.htmlEditorControlHelper.SelectionBorderTop = false;
            this.htmlEditorControlHelper.SelectionBullets = false;
            this.htmlEditorControlHelper.SelectionFont = null;
            this.htmlEditorControlHelper.SelectionForeColor = System.Drawing.Color.Empty;
            this.htmlEditorControlHelper.SelectionNumbering = false;
            this.htmlEditorControlHelper.Size = new System.Drawing.Size(264, 142);
            this.htmlEditorControlHelper.TabIndex = 2;
            this.htmlEditorControlHelper.Visible = false;
            // 
            // htmlEditorControl
            // 
            this.htmlEditorControl.AllowDrop = true;
            this.htmlEditorControl.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.htmlEditorControl.Charset = "";
            this.htmlEditorControl.ContainerControl = this;
            this.htmlEditorControl.ContextMenuStrip = this.contextMenu;
            this.htmlEditorControl.DefaultComposeSettings.BackColor = System.Drawing.Color.White;
            this.htmlEditorControl.DefaultComposeSettings.DefaultFont = new System.Drawing.Font("Arial", 10F);
            this.htmlEditorControl.DefaultComposeSettings.Enabled = false;
            this.htmlEditorControl.DefaultComposeSettings.ForeColor = System.Drawing.Color.Black;
            this.htmlEditorControl.DefaultPreamble = quavitra.EncodingType.Belarusian_Windows;
            this.htmlEditorControl.Dirty = false;
            this.htmlEditorControl.DocumentEncoding = quavitra.EncodingType.UTF8;
            this.htmlEditorControl.FileName = null;
            this.htmlEditorControl.FormatBlock = "";
            this.htmlEditorControl.IsLoaded = false;
            this.htmlEditorControl.Location = new System.Drawing.Point(0, 76);
            this.htmlEditorControl.Name = "htmlEditorControl";
            this.htmlEditorControl.SelectionAlignment = HTMLayAlignment.Left;
            this.htmlEditorControl.SelectionBackColor = System.Drawing.Color.Empty;
            this.htmlEditorControl.SelectionBorderBottom = false;
            this.htmlEditorControl.SelectionBorderLeft = false;
            this.htmlEditorControl.SelectionBorderOutside = false;
            this.htmlEditorControl.SelectionBorderRight = false;
            this.htmlEditorControl.SelectionBorderTop = false;
            this.htmlEditorControl.SelectionBullets = false;
            this.htmlEditorControl.SelectionFont = null;
            this.htmlEditorControl.SelectionForeColor = System.Drawing.Color.Empty;
            this.htmlEditorControl.SelectionNumbering = false;
            this.htmlEditorControl.Size = new System.Drawing.Size(825, 303);
            this.htmlEditorControl.TabIndex = 2;
            this.htmlEditorControl.Text = "htmlEditorControl";
            this.htmlEditorControl.ReadyStateChanged += new quavitra.ReadyStateChangedHandler(this.htmlEditorControl_ReadyStateChanged);
            this.htmlEditorControl.SelectionChanged += new System.EventHandler(this.htmlEditorControl_SelectionChanged);
            this.htmlEditorControl.ContentChanged += new System.EventHandler(this.htmlEditorControl_ContentChanged);
            this.htmlEditorControl.DoubleClick += new System.EventHandler(this.htmlEditorControl_DoubleClick);
            // 
            // toolStripFormat
            // 
            this.toolStripFormat.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripComboBoxStyle,
            this.toolStripComboBoxFontName,
            this.toolStripComboBoxFontSize,
            this.toolStripButtonFontBold,
            this.toolStripButtonFontItalic,
            this.toolStripButtonFontUnderline,
            this.toolStripButtonFontStrikethrough,
            this.toolStripButtonFontSuperscript,
            this.toolStripButtonFontSubscript,
            this.toolStripSeparator4,
            this.toolStripButtonFontDecrease,
            this.toolStripButtonFontIncrease,
            this.toolStripSeparator5,
            this.toolStripColorPickerFontColor,
            this.toolStripColorPickerHighlightColor,
            this.toolStripButtonClearFormatting,
            this.toolStripSeparator6,
            this.toolStripButtonJustifyLeft,
            this.toolStripButtonJustifyCenter,
            this.toolStripButtonJustifyRight,
            this.toolStripSeparator7,
            this.toolStripButtonOrderedList,
            this.toolStripButtonUnorderedList,
            this.toolStripButtonIndent,
            this.toolStripButtonOutdent,
            this.toolStripSeparator8,
            this.toolStripColorPickerShading,
            this.toolStripDropDownBorders});
            this.toolStripFormat.Location = new System.Drawing.Point(0, 49);
            this.toolStripFormat.Name = "toolStripFormat";
            this.toolStripFormat.Size = new System.Drawing.Size(825, 26);
            this.toolStripFormat.TabIndex = 8;
            this.toolStripFormat.Text = "Format";
            // 
            // toolStripComboBoxStyle
            // 
            this.toolStripComboBoxStyle.Name = "toolStripComboBoxStyle";
            this.toolStripComboBoxStyle.Size = new System.Drawing.Size(121, 26);
            this.toolStripComboBoxStyle.SelectedIndexChanged += new System.EventHandler(this.comboBoxStyle_SelectedIndexChanged);
            // 
            // toolStripComboBoxFontName
            // 
            this.toolStripComboBoxFontName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append;
            this.toolStripComboBoxFontName.Items.AddRange(new object[] {
            "Agency FB",
            "Agency FB",
            "Alba",
            "Alba Matter",
            "Alba Super",
            "Algerian",
            "Algerian",
            "Andalus",
            "Andalus",
            "Angsana New",
            "Angsana New",
            "AngsanaUPC",
            "AngsanaUPC",
            "Aparajita",
            "Arabic Transparent",
            "Arabic Typesetting",
            "Arial",
            "Arial",
            "Arial Black",
            "Arial Black",
            "Arial Narrow",
            "Arial Narrow",
            "Arial Rounded MT Bold",
            "Arial Rounded MT Bold",
            "Arial Unicode MS",
            "Arial Unicode MS",
            "Baby Kruffy",
            "Baskerville Old Face",
            "Baskerville Old Face",
            "Batang",
            "BatangChe",
            "Bauhaus 93",
            "Bauhaus 93",
            "Bell MT",
            "Bell MT",
            "Berlin Sans FB",
            "Berlin Sans FB",
            "Bernard MT Condensed",
            "Bernard MT Condensed",
            "Blackadder ITC",
            "Blackadder ITC",
            "Bodoni MT",
            "Bodoni MT",
            "Bodoni MT Black",
            "Bodoni MT Black",
            "Bodoni MT Condensed",
            "Bodoni MT Condensed",
            "Bodoni MT Poster Compressed",
            "Bodoni MT Poster Compressed",
            "Book Antiqua",
            "Book Antiqua",
            "Bookman Old Style",
            "Bookman Old Style",
            "Bookshelf Symbol 7",
            "Bookshelf Symbol 7",
            "Bradley Hand ITC",
            "Bradley Hand ITC",
            "Britannic Bold",
            "Britannic Bold",
            "Broadway",
            "Broadway",
            "Browallia New",
            "Browallia New",
            "BrowalliaUPC",
            "BrowalliaUPC",
            "Calibri",
            "Calibri",
            "Californian FB",
            "Californian FB",
            "Calisto MT",
            "Calisto MT",
            "Cambria",
            "Cambria",
            "Cambria Math",
            "Cambria Math",
            "Candara",
            "Candara",
            "Castellar",
            "Castellar",
            "Centaur",
            "Centaur",
            "Century",
            "Century",
            "Century Gothic",
            "Century Gothic",
            "Century Schoolbook",
            "Century Schoolbook",
            "Chiller",
            "Chiller",
            "Colonna MT",
            "Colonna MT",
            "Comic Sans MS",
            "Comic Sans MS",
            "Consolas",
            "Consolas",
            "Constantia",
            "Constantia",
            "Cooper Black",
            "Cooper Black",
            "Copperplate Gothic Bold",
            "Copperplate Gothic Bold",
            "Copperplate Gothic Light",
            "Copperplate Gothic Light",
            "Corbel",
            "Corbel",
            "Cordia New",
            "Cordia New",
            "CordiaUPC",
            "CordiaUPC",
            "Courier New",
            "Courier New",
            "Croobie",
            "Curlz MT",
            "Curlz MT",
            "DaunPenh",
            "David",
            "David",
            "David Transparent",
            "DFKai-SB",
            "DilleniaUPC",
            "DilleniaUPC",
            "DokChampa",
            "Dotum",
            "DotumChe",
            "EanGnivc",
            "Ebrima",
            "Edwardian Script ITC",
            "Edwardian Script ITC",
            "Elephant",
            "Elephant",
            "Engravers MT",
            "Engravers MT",
            "Eras Bold ITC",
            "Eras Bold ITC",
            "Eras Demi ITC",
            "Eras Demi ITC",
            "Eras Light ITC",
            "Eras Light ITC",
            "Eras Medium ITC",
            "Eras Medium ITC",
            "Estrangelo Edessa",
            "Estrangelo Edessa",
            "EucrosiaUPC",
            "EucrosiaUPC",
            "Euphemia",
            "FangSong",
            "Fat",
            "Felix Titling",
            "Felix Titling",
            "Fixed Miriam Transparent",
            "Footlight MT Light",
            "Footlight MT Light",
            "Forte",
            "Forte",
            "Franklin Gothic Book",
            "Franklin Gothic Book",
            "Franklin Gothic Demi",
            "Franklin Gothic Demi",
            "Franklin Gothic Demi Cond",
            "Franklin Gothic Demi Cond",
            "Franklin Gothic Heavy",
            "Franklin Gothic Heavy",
            "Franklin Gothic Medium",
            "Franklin Gothic Medium",
            "Franklin Gothic Medium Cond",
            "Franklin Gothic Medium Cond",
            "FrankRuehl",
            "FrankRuehl",
            "FreesiaUPC",
            "FreesiaUPC",
            "Freestyle Script",
            "Freestyle Script",
            "French Script MT",
            "French Script MT",
            "Freshbot",
            "Frosty",
            "Gabriola",
            "Garamond",
            "Garamond",
            "Gautami",
            "Gautami",
            "Georgia",
            "Georgia",
            "Gigi",
            "Gigi",
            "Gill Sans MT",
            "Gill Sans MT",
            "Gill Sans MT Condensed",
            "Gill Sans MT Condensed",
            "Gill Sans MT Ext Condensed Bold",
            "Gill Sans MT Ext Condensed Bold",
            "Gill Sans Ultra Bold",
            "Gill Sans Ultra Bold",
            "Gill Sans Ultra Bold Condensed",
            "Gill Sans Ultra Bold Condensed",
            "Gisha",
            "GlooGun",
            "Gloucester MT Extra Condensed",
            "Gloucester MT Extra Condensed",
            "Goudy Old Style",
            "Goudy Old Style",
            "Goudy Stout",
            "Goudy Stout",
            "Gulim",
            "GulimChe",
            "Gungsuh",
            "GungsuhChe",
            "Haettenschweiler",
            "Haettenschweiler",
            "Harrington",
            "Harrington",
            "High Tower Text",
            "High Tower Text",
            "Impact",
            "Impact",
            "Imprint MT Shadow",
            "Imprint MT Shadow",
            "Informal Roman",
            "Informal Roman",
            "IrisUPC",
            "IrisUPC",
            "Iskoola Pota",
            "JasmineUPC",
            "JasmineUPC",
            "Jenkins v2.0",
            "Jokerman",
            "Jokerman",
            "Jokewood",
            "Juice ITC",
            "Juice ITC",
            "KaiTi",
            "Kalinga",
            "Kartika",
            "Kartika",
            "Khmer UI",
            "KodchiangUPC",
            "KodchiangUPC",
            "Kokila",
            "Kristen ITC",
            "Kristen ITC",
            "Kunstler Script",
            "Kunstler Script",
            "Lao UI",
            "Latha",
            "Latha",
            "Leelawadee",
            "Levenim MT",
            "Levenim MT",
            "LilyUPC",
            "LilyUPC",
            "Lucida Bright",
            "Lucida Bright",
            "Lucida Calligraphy",
            "Lucida Calligraphy",
            "Lucida Console",
            "Lucida Console",
            "Lucida Fax",
            "Lucida Fax",
            "Lucida Handwriting",
            "Lucida Handwriting",
            "Lucida Sans",
            "Lucida Sans",
            "Lucida Sans Typewriter",
            "Lucida Sans Typewriter",
            "Lucida Sans Unicode",
            "Lucida Sans Unicode",
            "Maiandra GD",
            "Maiandra GD",
            "Malgun Gothic",
            "Mangal",
            "Mangal",
            "Marlett",
            "Marlett",
            "Matura MT Script Capitals",
            "Matura MT Script Capitals",
            "Meiryo",
            "Meiryo UI",
            "Microsoft Himalaya",
            "Microsoft JhengHei",
            "Microsoft New Tai Lue",
            "Microsoft PhagsPa",
            "Microsoft Sans Serif",
            "Microsoft Sans Serif",
            "Microsoft Tai Le",
            "Microsoft Uighur",
            "Microsoft YaHei",
            "Microsoft Yi Baiti",
            "MingLiU",
            "MingLiU-ExtB",
            "MingLiU_HKSCS",
            "MingLiU_HKSCS-ExtB",
            "Miriam",
            "Miriam",
            "Miriam Fixed",
            "Miriam Fixed",
            "Miriam Transparent",
            "Mistral",
            "Mistral",
            "Modern No. 20",
            "Modern No. 20",
            "Mongolian Baiti",
            "MoolBoran",
            "MS Gothic",
            "MS Mincho",
            "MS Mincho",
            "MS Outlook",
            "MS Outlook",
            "MS PGothic",
            "MS PMincho",
            "MS Reference Sans Serif",
            "MS Reference Sans Serif",
            "MS Reference Specialty",
            "MS Reference Specialty",
            "MS UI Gothic",
            "MT Extra",
            "MT Extra",
            "MV Boli",
            "MV Boli",
            "Narkisim",
            "Narkisim",
            "Niagara Engraved",
            "Niagara Engraved",
            "Niagara Solid",
            "Niagara Solid",
            "Nina",
            "Nina",
            "NSimSun",
            "Nyala",
            "OCR A Extended",
            "OCR A Extended",
            "Old English Text MT",
            "Old English Text MT",
            "Onyx",
            "Onyx",
            "Palatino Linotype",
            "Palatino Linotype",
            "Papyrus",
            "Papyrus",
            "Parchment",
            "Parchment",
            "Perpetua",
            "Perpetua",
            "Perpetua Titling MT",
            "Perpetua Titling MT",
            "Plantagenet Cherokee",
            "Playbill",
            "Playbill",
            "PMingLiU",
            "PMingLiU-ExtB",
            "Poor Richard",
            "Poor Richard",
            "Poornut",
            "Pristina",
            "Pristina",
            "PromtImperial",
            "Pussycat",
            "Raavi",
            "Raavi",
            "Rage Italic",
            "Rage Italic",
            "Ravie",
            "Ravie",
            "Rockwell",
            "Rockwell",
            "Rockwell Condensed",
            "Rockwell Condensed",
            "Rockwell Extra Bold",
            "Rockwell Extra Bold",
            "Rod",
            "Rod",
            "Rod Transparent",
            "Sakkal Majalla",
            "Script MT Bold",
            "Script MT Bold",
            "Segoe Condensed",
            "Segoe Print",
            "Segoe Script",
            "Segoe UI",
            "Segoe UI",
            "Segoe UI Light",
            "Segoe UI Semibold",
            "Segoe UI Symbol",
            "Shonar Bangla",
            "Showcard Gothic",
            "Showcard Gothic",
            "Shruti",
            "Shruti",
            "SimHei",
            "Simplified Arabic",
            "Simplified Arabic",
            "Simplified Arabic Fixed",
            "Simplified Arabic Fixed",
            "SimSun",
            "SimSun-ExtB",
            "Snap ITC",
            "Snap ITC",
            "Stencil",
            "Stencil",
            "Sylfaen",
            "Sylfaen",
            "Symbol",
            "Symbol",
            "Tahoma",
            "Tahoma",
            "Tempus Sans ITC",
            "Tempus Sans ITC",
            "Times New Roman",
            "Times New Roman",
            "Traditional Arabic",
            "Traditional Arabic",
            "Trebuchet MS",
            "Trebuchet MS",
            "Tunga",
            "Tunga",
            "Tw Cen MT",
            "Tw Cen MT",
            "Tw Cen MT Condensed",
            "Tw Cen MT Condensed",
            "Tw Cen MT Condensed Extra Bold",
            "Tw Cen MT Condensed Extra Bold",
            "Utsaah",
            "Vani",
            "Verdana",
            "Verdana",
            "Vijaya",
            "Viner Hand ITC",
            "Viner Hand ITC",
            "Vladimir Script",
            "Vladimir Script",
            "Vrinda",
            "Vrinda",
            "Webdings",
            "Webdings",
            "Weltron Urban",
            "Wide Latin",
            "Wide Latin",
            "Wingdings",
            "Wingdings",
            "Wingdings 2",
            "Wingdings 2",
            "Wingdings 3",
            "Wingdings 3"});
            this.toolStripComboBoxFontName.Name = "toolStripComboBoxFontName";
            this.toolStripComboBoxFontName.Size = new System.Drawing.Size(121, 26);
            this.toolStripComboBoxFontName.Sorted = true;
            this.toolStripComboBoxFontName.Text = "Times New Roman";
            this.toolStripComboBoxFontName.SelectedIndexChanged += new System.EventHandler(this.comboFontName_SelectedIndexChanged);
            // 
            // toolStripComboBoxFontSize
            // 
            this.toolStripComboBoxFontSize.AutoSize = false;
            this.toolStripComboBoxFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.toolStripComboBoxFontSize.DropDownWidth = 40;
            this.toolStripComboBoxFontSize.Items.AddRange(new object[] {
            "8",
            "10",
            "12",
            "14",
            "18",
            "24",
            "36",
            "48"});
            this.toolStripComboBoxFontSize.Name = "toolStripComboBoxFontSize";
            this.toolStripComboBoxFontSize.Size = new System.Drawing.Size(40, 23);
            this.toolStripComboBoxFontSize.SelectedIndexChanged += new System.EventHandler(this.comboFontSize_SelectedIndexChanged);
            // 
            // toolStripButtonFontBold
            // 
            this.toolStripButtonFontBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontBold.Image = global::HtmlEditor.Properties.Resources.bold16;
            this.toolStripButtonFontBold.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontBold.Name = "toolStripButtonFontBold";
            this.toolStripButtonFontBold.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontBold.Text = "Bold";
            this.toolStripButtonFontBold.Click += new System.EventHandler(this.MenuItemFontBold_Click);
            // 
            // toolStripButtonFontItalic
            // 
            this.toolStripButtonFontItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontItalic.Image = global::HtmlEditor.Properties.Resources.italic16;
            this.toolStripButtonFontItalic.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontItalic.Name = "toolStripButtonFontItalic";
            this.toolStripButtonFontItalic.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontItalic.Text = "Italic";
            this.toolStripButtonFontItalic.Click += new System.EventHandler(this.MenuItemFontItalic_Click);
            // 
            // toolStripButtonFontUnderline
            // 
            this.toolStripButtonFontUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontUnderline.Image = global::HtmlEditor.Properties.Resources.underline16;
            this.toolStripButtonFontUnderline.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontUnderline.Name = "toolStripButtonFontUnderline";
            this.toolStripButtonFontUnderline.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontUnderline.Text = "Underline";
            this.toolStripButtonFontUnderline.Click += new System.EventHandler(this.MenuItemFontUnderline_Click);
            // 
            // toolStripButtonFontStrikethrough
            // 
            this.toolStripButtonFontStrikethrough.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontStrikethrough.Image = global::HtmlEditor.Properties.Resources.strikethru16;
            this.toolStripButtonFontStrikethrough.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontStrikethrough.Name = "toolStripButtonFontStrikethrough";
            this.toolStripButtonFontStrikethrough.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontStrikethrough.Text = "Strikethrough";
            this.toolStripButtonFontStrikethrough.Click += new System.EventHandler(this.MenuItemFontStrikethrough_Click);
            // 
            // toolStripButtonFontSuperscript
            // 
            this.toolStripButtonFontSuperscript.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontSuperscript.Image = global::HtmlEditor.Properties.Resources.superindex16;
            this.toolStripButtonFontSuperscript.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontSuperscript.Name = "toolStripButtonFontSuperscript";
            this.toolStripButtonFontSuperscript.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontSuperscript.Text = "Superscript";
            this.toolStripButtonFontSuperscript.Click += new System.EventHandler(this.MenuItemFontSuperscript_Click);
            // 
            // toolStripButtonFontSubscript
            // 
            this.toolStripButtonFontSubscript.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontSubscript.Image = global::HtmlEditor.Properties.Resources.subindex16;
            this.toolStripButtonFontSubscript.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontSubscript.Name = "toolStripButtonFontSubscript";
            this.toolStripButtonFontSubscript.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontSubscript.Text = "Subscript";
            this.toolStripButtonFontSubscript.Click += new System.EventHandler(this.MenuItemFontSubscript_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(6, 26);
            // 
            // toolStripButtonFontDecrease
            // 
            this.toolStripButtonFontDecrease.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontDecrease.Image = global::HtmlEditor.Properties.Resources.fontsizedecrease16;
            this.toolStripButtonFontDecrease.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontDecrease.Name = "toolStripButtonFontDecrease";
            this.toolStripButtonFontDecrease.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontDecrease.Text = "Font Decrease";
            this.toolStripButtonFontDecrease.Click += new System.EventHandler(this.MenuItemFontShrink_Click);
            // 
            // toolStripButtonFontIncrease
            // 
            this.toolStripButtonFontIncrease.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonFontIncrease.Image = global::HtmlEditor.Properties.Resources.fontsizeincrease16;
            this.toolStripButtonFontIncrease.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonFontIncrease.Name = "toolStripButtonFontIncrease";
            this.toolStripButtonFontIncrease.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonFontIncrease.Text = "Font Increase";
            this.toolStripButtonFontIncrease.Click += new System.EventHandler(this.MenuItemFontGrow_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(6, 26);
            // 
            // toolStripColorPickerFontColor
            // 
            this.toolStripColorPickerFontColor.AutoSize = false;
            this.toolStripColorPickerFontColor.ButtonDisplayStyle = OfficePickers.ColorPicker.ToolStripColorPickerDisplayType.ImageAndColorBoxBelow;
            this.toolStripColorPickerFontColor.Color = System.Drawing.Color.Black;
            this.toolStripColorPickerFontColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripColorPickerFontColor.Image = ((System.Drawing.Image)(resources.GetObject("toolStripColorPickerFontColor.Image")));
            this.toolStripColorPickerFontColor.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
            this.toolStripColorPickerFontColor.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripColorPickerFontColor.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripColorPickerFontColor.Name = "toolStripColorPickerFontColor";
            this.toolStripColorPickerFontColor.Size = new System.Drawing.Size(30, 23);
            this.toolStripColorPickerFontColor.Text = "Font Color";
            this.toolStripColorPickerFontColor.ToolTipText = "Font Color";
            this.toolStripColorPickerFontColor.SelectedColorChanged += new System.EventHandler(this.toolStripColorPickerFontColor_SelectedColorChanged);
            this.toolStripColorPickerFontColor.ButtonPortionClicked += new System.EventHandler(this.toolStripColorPickerFontColor_ButtonPortionClicked);
            this.toolStripColorPickerFontColor.DropDownOpening += new System.EventHandler(this.toolStripColorPickerFontColor_DropDownOpening);
            // 
            // toolStripColorPickerHighlightColor
            // 
            this.toolStripColorPickerHighlightColor.AutoSize = false;
            this.toolStripColorPickerHighlightColor.ButtonDisplayStyle = OfficePickers.ColorPicker.ToolStripColorPickerDisplayType.ImageAndColorBoxBelow;
            this.toolStripColorPickerHighlightColor.Color = System.Drawing.Color.White;
            this.toolStripColorPickerHighlightColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripColorPickerHighlightColor.Image = global::HtmlEditor.Properties.Resources.hilight16_2;
            this.toolStripColorPickerHighlightColor.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
            this.toolStripColorPickerHighlightColor.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripColorPickerHighlightColor.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripColorPickerHighlightColor.Name = "toolStripColorPickerHighlightColor";
            this.toolStripColorPickerHighlightColor.Size = new System.Drawing.Size(30, 23);
            this.toolStripColorPickerHighlightColor.Text = "Highlight Color";
            this.toolStripColorPickerHighlightColor.ToolTipText = "Highlight Color";
            this.toolStripColorPickerHighlightColor.SelectedColorChanged += new System.EventHandler(this.toolStripColorPickerHighlightColor_SelectedColorChanged);
            this.toolStripColorPickerHighlightColor.ButtonPortionClicked += new System.EventHandler(this.toolStripColorPickerHighlightColor_ButtonPortionClicked);
            this.toolStripColorPickerHighlightColor.DropDownOpening += new System.EventHandler(this.toolStripColorPickerHighlightColor_DropDownOpening);
            // 
            // toolStripButtonClearFormatting
            // 
            this.toolStripButtonClearFormatting.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonClearFormatting.Image = global::HtmlEditor.Properties.Resources.eraseformat16;
            this.toolStripButtonClearFormatting.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonClearFormatting.Name = "toolStripButtonClearFormatting";
            this.toolStripButtonClearFormatting.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonClearFormatting.Text = "Clear Formatting";
            this.toolStripButtonClearFormatting.Click += new System.EventHandler(this.MenuItemFormatClear_Click);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(6, 26);
            // 
            // toolStripButtonJustifyLeft
            // 
            this.toolStripButtonJustifyLeft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonJustifyLeft.Image = global::HtmlEditor.Properties.Resources.textalignleft16;
            this.toolStripButtonJustifyLeft.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonJustifyLeft.Name = "toolStripButtonJustifyLeft";
            this.toolStripButtonJustifyLeft.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonJustifyLeft.Text = "Justify Left";
            this.toolStripButtonJustifyLeft.Click += new System.EventHandler(this.MenuItemParagraphJustifyLeft_Click);
            // 
            // toolStripButtonJustifyCenter
            // 
            this.toolStripButtonJustifyCenter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonJustifyCenter.Image = global::HtmlEditor.Properties.Resources.textaligncenter16;
            this.toolStripButtonJustifyCenter.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonJustifyCenter.Name = "toolStripButtonJustifyCenter";
            this.toolStripButtonJustifyCenter.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonJustifyCenter.Text = "Justify Center";
            this.toolStripButtonJustifyCenter.Click += new System.EventHandler(this.MenuItemParagraphJustifyCenter_Click);
            // 
            // toolStripButtonJustifyRight
            // 
            this.toolStripButtonJustifyRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonJustifyRight.Image = global::HtmlEditor.Properties.Resources.textalignright16;
            this.toolStripButtonJustifyRight.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonJustifyRight.Name = "toolStripButtonJustifyRight";
            this.toolStripButtonJustifyRight.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonJustifyRight.Text = "Justify Right";
            this.toolStripButtonJustifyRight.Click += new System.EventHandler(this.MenuItemParagraphJustifyRight_Click);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            this.toolStripSeparator7.Size = new System.Drawing.Size(6, 26);
            // 
            // toolStripButtonOrderedList
            // 
            this.toolStripButtonOrderedList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonOrderedList.Image = global::HtmlEditor.Properties.Resources.orderedlist16;
            this.toolStripButtonOrderedList.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonOrderedList.Name = "toolStripButtonOrderedList";
            this.toolStripButtonOrderedList.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonOrderedList.Text = "Ordered List";
            this.toolStripButtonOrderedList.Click += new System.EventHandler(this.MenuItemParagraphOrderedList_Click);
            // 
            // toolStripButtonUnorderedList
            // 
            this.toolStripButtonUnorderedList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonUnorderedList.Image = global::HtmlEditor.Properties.Resources.unorderedlist16;
            this.toolStripButtonUnorderedList.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonUnorderedList.Name = "toolStripButtonUnorderedList";
            this.toolStripButtonUnorderedList.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonUnorderedList.Text = "Unordered List";
            this.toolStripButtonUnorderedList.Click += new System.EventHandler(this.MenuItemParagraphUnorderedList_Click);
            // 
            // toolStripButtonIndent
            // 
            this.toolStripButtonIndent.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonIndent.Image = global::HtmlEditor.Properties.Resources.indentdecrease16;
            this.toolStripButtonIndent.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonIndent.Name = "toolStripButtonIndent";
            this.toolStripButtonIndent.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonIndent.Text = "Decrease Indent";
            this.toolStripButtonIndent.Click += new System.EventHandler(this.MenuItemParagraphDecreaseIndent_Click);
            // 
            // toolStripButtonOutdent
            // 
            this.toolStripButtonOutdent.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonOutdent.Image = global::HtmlEditor.Properties.Resources.indentincrease16;
            this.toolStripButtonOutdent.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonOutdent.Name = "toolStripButtonOutdent";
            this.toolStripButtonOutdent.Size = new System.Drawing.Size(23, 23);
            this.toolStripButtonOutdent.Text = "Increase Indent";
            this.toolStripButtonOutdent.Click += new System.EventHandler(this.MenuItemParagraphIncreaseIndent_Click);
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            this.toolStripSeparator8.Size = new System.Drawing.Size(6, 26);
            // 
            // toolStripColorPickerShading
            // 
            this.toolStripColorPickerShading.AutoSize = false;
            this.toolStripColorPickerShading.ButtonDisplayStyle = OfficePickers.ColorPicker.ToolStripColorPickerDisplayType.ImageAndColorBoxBelow;
            this.toolStripColorPickerShading.Color = System.Drawing.Color.White;
            this.toolStripColorPickerShading.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripColorPickerShading.Image = global::HtmlEditor.Properties.Resources.fill14;
            this.toolStripColorPickerShading.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
            this.toolStripColorPickerShading.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripColorPickerShading.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripColorPickerShading.Name = "toolStripColorPickerShading";
            this.toolStripColorPickerShading.Size = new System.Drawing.Size(30, 23);
            this.toolStripColorPickerShading.Text = "Shading";
            this.toolStripColorPickerShading.ToolTipText = "Shading";
            this.toolStripColorPickerShading.SelectedColorChanged += new System.EventHandler(this.toolStripColorPickerShading_SelectedColorChanged);
            this.toolStripColorPickerShading.ButtonPortionClicked += new System.EventHandler(this.toolStripColorPickerShading_ButtonPortionClicked);
            // 
            // toolStripDropDownBorders
            // 
            this.toolStripDropDownBorders.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripDropDownBorders.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItemBorderBottom,
            this.toolStripMenuItemBorderTop,
            this.toolStripMenuItemBorderLeft,
            this.toolStripMenuItemBorderRight,
            this.toolStripMenuItemBorderOutside,
            this.toolStripMenuItemBorderNo});
            this.toolStripDropDownBorders.Image = global::HtmlEditor.Properties.Resources.borderoutside16;
            this.toolStripDropDownBorders.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripDropDownBorders.Name = "toolStripDropDownBorders";
            this.toolStripDropDownBorders.Size = new System.Drawing.Size(29, 23);
            this.toolStripDropDownBorders.Text = "Borders";
            // 
            // toolStripMenuItemBorderBottom
            // 
            this.toolStripMenuItemBorderBottom.Image = global::HtmlEditor.Properties.Resources.borderbottom16;
            this.toolStripMenuItemBorderBottom.Name = "toolStripMenuItemBorderBottom";
            this.toolStripMenuItemBorderBottom.Size = new System.Drawing.Size(158, 22);
            this.toolStripMenuItemBorderBottom.Text = "&Bottom Border";
            this.toolStripMenuItemBorderBottom.Click += new System.EventHandler(this.MenuItemBorderBottom_Click);
            // 
            // toolStripMenuItemBorderTop
            // 
            this.toolStripMenuItemBorderTop.Image = global::HtmlEditor.Properties.Resources.bordertop16;
            this.toolStripMenuItemBorderTop.Name = "toolStripMenuItemBorderTop";
            this.toolStripMenuItemBorderTop.Size = new System.Drawing.Size(158, 22);
            this.toolStripMenuItemBorderTop.Text = "&Top Border";
            this.toolStripMenuItemBorderTop.Click += new System.EventHandler(this.MenuItemBorderTop_Click);
            // 
            // toolStripMenuItemBorderLeft
            // 
            this.toolStripMenuItemBorderLeft.Image = global::HtmlEditor.Properties.Resources.borderleft16;
            this.toolStripMenuItemBorderLeft.Name = "toolStripMenuItemBorderLeft";
            this.toolStripMenuItemBorderLeft.Size = new System.Drawing.Size(158, 22);
            this.toolStripMenuItemBorderLeft.Text = "&Left Border";
            this.toolStripMenuItemBorderLeft.Click += new System.EventHandler(this.MenuItemBorderLeft_Click);
            // 
            // toolStripMenuItemBorderRight
            // 
            this.toolStripMenuItemBorderRight.Image = global::HtmlEditor.Properties.Resources.borderright16;
            this.toolStripMenuItemBorderRight.Name = "toolStripMenuItemBorderRight";
            this.toolStripMenuItemBorderRight.Size = new System.Drawing.Size(158, 22);
            this.toolStripMenuItemBorderRight.Text = "&Right Border";
            this.toolStripMenuItemBorderRight.Click += new System.EventHandler(this.MenuItemBorderRight_Click);
            // 
            // toolStripMenuItemBorderOutside
            // 
            this.toolStripMenuItemBorderOutside.Image = global::HtmlEditor.Properties.Resources.borderoutside16;
            this.toolStripMenuItemBorderOutside.Name = "toolStripMenuItemBorderOutside";
            this.toolStripMenuItemBorderOutside.Size = new System.Drawing.Size(158, 22);
            this.toolStripMenuItemBorderOutside.Text = "&Outside Borders";
            this.toolStripMenuItemBorderOutside.Click += new System.EventHandler(this.MenuItemBorderOutside_Click);
            // 
            // toolStripMenuItemBorderNo
            // 
            this.toolStripMenuItemBorderNo.Image = global::HtmlEditor.Properties.Resources.noborder16;
            this.toolStripMenuItemBorderNo.Name = "toolStripMenuItemBorderNo";
            this.toolStripMenuItemBorderNo.Size = new System.Drawing.Size(158, 22);
            this.toolStripMenuItemBorderNo.Text = "&No Border";
            this.toolStripMenuItemBorderNo.Click += new System.EventHandler(this.MenuItemBorderNo_Click);
            // 
            // HtmlCodeViewer
            // 
            this.HtmlCodeViewer.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.HtmlCodeViewer.ConfigurationManager.Language = "html";
            this.HtmlCodeViewer.Location = new System.Drawing.Point(0, 49);
            this.HtmlCodeViewer.Margins.Margin2.Width = 16;
            this.HtmlCodeViewer.Name = "HtmlCodeViewer";
            this.HtmlCodeViewer.Size = new System.Drawing.Size(825, 330);
            this.HtmlCodeViewer.Styles.BraceBad.FontName = "Verdana";
            this.HtmlCodeViewer.Styles.BraceLight.FontName = "Verdana";
            this.HtmlCodeViewer.Styles.ControlChar.FontName = "Verdana";
            this.HtmlCodeViewer.Styles.Default.FontName = "Verdana";
            this.HtmlCodeViewer.Styles.IndentGuide.FontName = "Verdana";
            this.HtmlCodeViewer.Styles.LastPredefined.FontName = "Verdana";
            this.HtmlCodeViewer.Styles.LineNumber.FontName = "Verdana";
            this.HtmlCodeViewer.Styles.Max.FontName = "Verdana";
            this.HtmlCodeViewer.TabIndex = 9;
            this.HtmlCodeViewer.Visible = false;
            this.HtmlCodeViewer.TextChanged += new System.EventHandler<System.EventArgs>(this.HtmlCodeViewer_TextChanged);
            this.HtmlCodeViewer.SelectionChanged += new System.EventHandler(this.HtmlCodeViewer_SelectionChanged);
            // 
            // Editor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(825, 402);
            this.Controls.Add(this.toolStripFormat);
            this.Controls.Add(this.toolStripEdit);
            this.Controls.Add(this.statusStrip);
            this.Controls.Add(this.htmlEditorControlHelper);
            this.Controls.Add(this.menuEditor);
            this.Controls.Add(this.HtmlCodeViewer);
            this.Controls.Add(this.htmlEditorControl);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuEditor;
            this.Name = "Editor";
            this.Text = "HTML Editor";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Editor_FormClosing);
            this.Load += new System.EventHandler(this.Editor_Load);
            this.menuEditor.ResumeLayout(false);
            this.menuEditor.PerformLayout();
            this.contextMenu.ResumeLayout(false);
            this.statusStrip.ResumeLayout(false);
            this.statusStrip.PerformLayout();
            this.toolStripEdit.ResumeLayout(false);
            this.toolStripEdit.PerformLayout();
            this.toolStripFormat.ResumeLayout(false);
            this.toolStripFormat.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.HtmlCodeViewer)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
	}
}
