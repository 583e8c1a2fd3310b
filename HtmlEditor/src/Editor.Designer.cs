using System;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Runtime.InteropServices;

using quavitra;
using lorbetec;

using ScintillaNet;


namespace HtmlEditor
{
	public partial class Editor : Form
	{
		private System.ComponentModel.IContainer components;

		private HtmlEditorControl htmlEditorControl;
		private FontDialog fontDialog;
		private ColorDialog colorDialog;
		private HtmlEditorControl htmlEditorControlHelper;

		private ToolStripMenuItem MenuItemFile;
		/// <summary>Creates a new document.</summary>
		private ToolStripMenuItem MenuItemFileNew;
		/// <summary>Creates a new document from an existing file.</summary>
		private ToolStripMenuItem MenuItemFileOpen;
		/// <summary>Closes the current document.</summary>
		private ToolStripMenuItem MenuItemClose;
		private ToolStripSeparator MenuFileSeparator1;
		/// <summary>Saves the current document.</summary>
		private ToolStripMenuItem MenuItemFileSave;
		/// <summary>Saves the current document with a file name provided by the user.</summary>
		private ToolStripMenuItem MenuItemFileSaveAs;
		private ToolStripSeparator MenuFileSeparator2;
		private ToolStripMenuItem MenuItemFilePrintPreview;
		private ToolStripMenuItem MenuItemFilePrint;
		private ToolStripSeparator MenuFileSeparator3;
		/// <summary>Exits the application.</summary>
		private ToolStripMenuItem MenuItemFileExit;
		private ToolStripMenuItem MenuItemEdit;
		/// <summary>Reverts the last editing step.</summary>
		private ToolStripMenuItem MenuItemEditUndo;
		private ToolStripMenuItem MenuItemEditRedo;
		private ToolStripSeparator MenuEditSeparator1;
		private ToolStripMenuItem MenuItemEditCut;
		private ToolStripMenuItem MenuItemEditCopy;
		private ToolStripMenuItem MenuItemEditPaste;
		private ToolStripSeparator MenuEditSeparator2;
		private ToolStripMenuItem MenuItemEditDelete;
		private ToolStripMenuItem MenuItemEditSelectAll;
		private ToolStripSeparator MenuEditSeparator3;
		private ToolStripMenuItem MenuItemEditFind;
		private ToolStripMenuItem MenuItemEditReplace;
		private ToolStripMenuItem MenuItemInsert;
		private ToolStripMenuItem MenuItemInsertBreak;
		private ToolStripMenuItem MenuItemInsertLine;
		private ToolStripMenuItem MenuItemInsertPicture;
		private ToolStripMenuItem MenuItemInsertScreenshot;
		private ToolStripSeparator MenuInsertSeparator1;
		private ToolStripMenuItem MenuItemInsertHyperlink;
		private ToolStripMenuItem MenuItemInsertHyperlinkRelative;
		private ToolStripMenuItem MenuItemInsertHyperlinkToBookmark;
		private ToolStripSeparator MenuInsertSeparator2;
		private ToolStripMenuItem MenuItemInsertBookmark;
		private ToolStripMenuItem MenuItemInsertSymbol;
		private ToolStripMenuItem MenuItemFormat;
		private ToolStripMenuItem MenuItemFormatStyle;
		private ToolStripMenuItem MenuItemFormatStyle1;
		private ToolStripMenuItem MenuItemFormatStyle2;
		private ToolStripMenuItem MenuItemFormatStyle3;
		private ToolStripMenuItem MenuItemFormatStyle4;
		private ToolStripSeparator MenuFormatSeparator1;
		private ToolStripMenuItem MenuItemFormatFont;
		private ToolStripMenuItem MenuItemFontDialog;
		private ToolStripMenuItem MenuItemFontBold;
		private ToolStripMenuItem MenuItemFontItalic;
		private ToolStripMenuItem MenuItemFontUnderline;
		private ToolStripMenuItem MenuItemFontStrikethrough;
		private ToolStripMenuItem MenuItemFontSubscript;
		private ToolStripMenuItem MenuItemFontSuperscript;
		private ToolStripMenuItem MenuItemFontGrow;
		private ToolStripMenuItem MenuItemFontShrink;
		private ToolStripMenuItem MenuItemFontColor;
		private ToolStripMenuItem MenuItemFontHighlightColor;
		private ToolStripMenuItem MenuItemFormatParagraph;
		private ToolStripMenuItem MenuItemParagraphOrderedList;
		private ToolStripMenuItem MenuItemParagraphUnorderedList;
		private ToolStripSeparator MenuParagraphSeparator1;
		private ToolStripMenuItem MenuItemParagraphDecreaseIndent;
		private ToolStripMenuItem MenuItemParagraphIncreaseIndent;
		private ToolStripSeparator MenuParagraphSeparator2;
		private ToolStripMenuItem MenuItemParagraphJustifyLeft;
		private ToolStripMenuItem MenuItemParagraphJustifyCenter;
		private ToolStripMenuItem MenuItemParagraphJustifyRight;
		private ToolStripSeparator MenuParagraphSeparator3;
		private ToolStripMenuItem MenuItemParagraphShading;
		private ToolStripMenuItem MenuItemParagraphBorders;
		private ToolStripMenuItem MenuItemBorderBottom;
		private ToolStripMenuItem MenuItemBorderTop;
		private ToolStripMenuItem MenuItemBorderLeft;
		private ToolStripMenuItem MenuItemBorderRight;
		private ToolStripSeparator MenuBordersSeparator1;
		private ToolStripMenuItem MenuItemBorderOutside;
		private ToolStripMenuItem MenuItemBorderNo;
		private ToolStripMenuItem MenuItemFormatClear;
		private ToolStripMenuItem MenuItemFormatPictureProperties;
		private ToolStripMenuItem MenuItemTools;
		private ToolStripMenuItem MenuItemToolsSpelling;
		private ToolStripMenuItem MenuItemTable;
		private ToolStripMenuItem MenuItemTableInsert;
		private ToolStripMenuItem MenuItemTableInsertTable;
		private ToolStripSeparator MenuTableInsertSeparator1;
		private ToolStripMenuItem MenuItemInsertColumnToTheLeft;
		private ToolStripMenuItem MenuItemInsertColumnToTheRight;
		private ToolStripSeparator MenuTableInsertSeparator2;
		private ToolStripMenuItem MenuItemInsertRowAbove;
		private ToolStripMenuItem MenuItemInsertRowBelow;
		private ToolStripSeparator MenuTableInsertSeparator3;
		private ToolStripMenuItem MenuItemInsertCellToTheLeft;
		private ToolStripMenuItem MenuItemInsertCellToTheRight;
		private ToolStripSeparator MenuTableInsertSeparator4;
		private ToolStripMenuItem MenuItemInsertCaption;
		private ToolStripMenuItem MenuItemTableDelete;
		private ToolStripMenuItem MenuItemDeleteRows;
		private ToolStripMenuItem MenuItemDeleteColumns;
		private ToolStripMenuItem MenuItemDeleteCells;
		private ToolStripMenuItem MenuItemDeleteCaption;
		private ToolStripMenuItem MenuItemDeleteTable;
		private ToolStripMenuItem MenuItemTableSelect;
		private ToolStripMenuItem MenuItemSelectTable;
		private ToolStripMenuItem MenuItemSelectRow;
		private ToolStripMenuItem MenuItemSelectColumn;
		private ToolStripMenuItem MenuItemSelectCell;
		private ToolStripMenuItem MenuItemTableModify;
		private ToolStripMenuItem MenuItemSplitCells;
		private ToolStripMenuItem MenuItemMergeCells;
		private ToolStripSeparator MenuTableSeparator1;
		private ToolStripMenuItem MenuItemTableProperties;
		private ToolStripMenuItem MenuItemCellProperties;

		private MenuStrip menuEditor;

		private ToolStrip toolStripEdit;
		private ToolStripButton toolStripButtonNew;
		private ToolStripButton toolStripButtonOpen;
		private ToolStripButton toolStripButtonSave;
		private ToolStripButton toolStripButtonSaveAs;
		private ToolStripButton toolStripButtonPrintPreview;
		private ToolStripButton toolStripButtonPrint;
		private ToolStripSeparator toolStripSeparator1;
		private ToolStripButton toolStripButtonCut;
		private ToolStripButton toolStripButtonCopy;
		private ToolStripButton toolStripButtonPaste;
		private ToolStripButton toolStripButtonFind;
		private ToolStripButton toolStripButtonSpelling;
		private ToolStripSeparator toolStripSeparator2;
		private ToolStripButton toolStripButtonUndo;
		private ToolStripButton toolStripButtonRedo;
		private ToolStripSeparator toolStripSeparator3;
		private ToolStripButton toolStripButtonInsertImage;
		private ToolStripButton toolStripButtonInsertHyperlink;
		private ToolStripButton toolStripButtonInsertTable;

		private Timer timer1;

		private Timer timer2;

		private const int WM_CUT = 0x0300;
		private const int WM_COPY = 0x0301;
		private const int WM_PASTE = 0x0302;
		private const int WM_CLEAR = 0x0303;
		private const int WM_USER = 0x0400;
		private const int EM_UNDO = 0x0C7;
		private const int EM_REDO = 0x0454;
		private const int EM_CANPASTE = 0x0432;
		private const int EM_CANUNDO = 0x0C6;
		private const int EM_CANREDO = 0x0455;
		private static int SendMessage(IntPtr hWnd, int msg, int wp, int lp)
		{
			return ((Scintilla)Control.FromHandle(hWnd)).SendMessage(msg, wp, lp);
		}

		private ToolStripMenuItem MenuItemFilePageSetup;
		private ToolStrip toolStripFormat;
		private ToolStripComboBox toolStripComboBoxStyle;
        private ToolStripFontComboBox toolStripComboBoxFontName;
		private ToolStripComboBox toolStripComboBoxFontSize;
		private ToolStripButton toolStripButtonFontBold;
		private ToolStripButton toolStripButtonFontItalic;
		private ToolStripButton toolStripButtonFontUnderline;
		private ToolStripButton toolStripButtonFontStrikethrough;
		private ToolStripButton toolStripButtonFontSuperscript;
		private ToolStripButton toolStripButtonFontSubscript;
		private ToolStripSeparator toolStripSeparator4;
		private ToolStripButton toolStripButtonFontDecrease;
		private ToolStripButton toolStripButtonFontIncrease;
		private ToolStripSeparator toolStripSeparator5;
		private OfficePickers.ColorPicker.ToolStripColorPicker toolStripColorPickerFontColor;
		private OfficePickers.ColorPicker.ToolStripColorPicker toolStripColorPickerHighlightColor;
		private ToolStripButton toolStripButtonClearFormatting;
		private ToolStripSeparator toolStripSeparator6;
		private ToolStripButton toolStripButtonJustifyLeft;
		private ToolStripButton toolStripButtonJustifyCenter;
		private ToolStripButton toolStripButtonJustifyRight;
		private ToolStripSeparator toolStripSeparator7;
		private ToolStripButton toolStripButtonOrderedList;
		private ToolStripButton toolStripButtonUnorderedList;
		private ToolStripButton toolStripButtonIndent;
		private ToolStripButton toolStripButtonOutdent;
		private ToolStripSeparator toolStripSeparator8;
		private OfficePickers.ColorPicker.ToolStripColorPicker toolStripColorPickerShading;
		private ToolStripDropDownButton toolStripDropDownBorders;
		private ToolStripMenuItem toolStripMenuItemBorderBottom;
		private ToolStripMenuItem toolStripMenuItemBorderTop;
		private ToolStripMenuItem toolStripMenuItemBorderLeft;
		private ToolStripMenuItem toolStripMenuItemBorderRight;
		private ToolStripMenuItem toolStripMenuItemBorderOutside;
		private ToolStripMenuItem toolStripMenuItemBorderNo;
		private Scintilla HtmlCodeViewer;

        private StatusStrip statusStrip;
        private ToolStripStatusLabel StatusLabelInfo;

        private ToolStripMenuItem MenuItemView;
        private ToolStripMenuItem MenuItemViewDesign;
        private ToolStripMenuItem MenuItemViewCode;
        private ToolStripMenuItem MenuItemViewPreview;
        private ViewMode CurrentViewMode = ViewMode.Design;
        
        private ToolStripSeparator MenuItemViewSeparator1;
        private ToolStripMenuItem MenuItemViewStatusbar;

        private ToolStripSeparator MenuItemViewSeparator2;
        private ToolStripMenuItem MenuItemViewWordWrap;

        private ToolStripSeparator MenuItemViewSeparator3;
        private ToolStripMenuItem MenuItemViewFoldLevel;
        private ToolStripMenuItem MenuItemViewUnfoldLevel;
        private ToolStripMenuItem MenuItemViewFoldAll;
        private ToolStripMenuItem MenuItemViewUnfoldAll;

        private ToolStripSeparator MenuItemViewSeparator4;
        private ToolStripMenuItem MenuItemViewNavigateForvard;
        private ToolStripMenuItem MenuItemViewNavigateBackward;

        private ContextMenuStrip contextMenu;
		private ToolStripMenuItem contextMenuItemCut;
		private ToolStripMenuItem contextMenuItemCopy;
		private ToolStripMenuItem contextMenuItemPaste;
		private ToolStripSeparator contextMenuSeparator1;
		private ToolStripMenuItem contextMenuItemInsertRow;
		private ToolStripMenuItem contextMenuItemInsertColumn;
		private ToolStripMenuItem contextMenuItemSplitCells;
		private ToolStripMenuItem contextMenuItemDeleteRows;
		private ToolStripMenuItem contextMenuItemDeleteColumns;
		private ToolStripMenuItem contextMenuItemDeleteCells;
		private ToolStripMenuItem contextMenuItemMergeCells;
		private ToolStripSeparator contextMenuSeparator2;
		private ToolStripMenuItem contextMenuItemTableProperties;
		private ToolStripMenuItem contextMenuItemCellProperties;
		private ToolStripSeparator contextMenuSeparator3;
		private ToolStripMenuItem contextMenuItemFont;
		private ToolStripMenuItem contextMenuItemImagProperties;
		private ToolStripMenuItem MenuItemHelp;
		private ToolStripMenuItem MenuItemHelpAbout;

        private bool mSkipTextChanges = false;

        protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
    }
}
