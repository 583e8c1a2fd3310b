Option Compare Text

''' <summary>
''' Option Compare Text at the top of this file makes string comparisons written in this file ignore
''' case. Being a Friend module, its members are visible only inside this assembly, and other code
''' can use them without qualifying them with the module name.
''' </summary>
Friend Module GlobalDefsAndVars

    ''' <summary>
    ''' The component type names are singular, while the matching tag names below are plural, for
    ''' example "Form" against "Forms". Joining them is not interchangeable, so pick the set that
    ''' fits the context.
    ''' </summary>
    Public Const COMPONENT_TYPE_NAME_TABLE As String = "Table"
    Public Const COMPONENT_TYPE_NAME_FORM As String = "Form"
    Public Const COMPONENT_TYPE_NAME_REPORT As String = "Report"
    Public Const COMPONENT_TYPE_NAME_QUERY As String = "Query"
    Public Const COMPONENT_TYPE_NAME_MACRO As String = "Macro"
    Public Const COMPONENT_TYPE_NAME_WORKSHEET As String = "Worksheet"
    Public Const COMPONENT_TYPE_NAME_CHART As String = "Chart"
    Public Const COMPONENT_TYPE_NAME_VBFORM As String = "VBForm"

    ''' <summary>
    ''' The tag names pair with the type names above, one plural for each singular. VBForm and the
    ''' WPF designer name have no tag here.
    ''' </summary>
    Public Const COMPONENT_TAG_NAME_TABLES As String = "Tables"
    Public Const COMPONENT_TAG_NAME_FORMS As String = "Forms"
    Public Const COMPONENT_TAG_NAME_REPORTS As String = "Reports"
    Public Const COMPONENT_TAG_NAME_QUERIES As String = "Queries"
    Public Const COMPONENT_TAG_NAME_MACROS As String = "Macros"
    Public Const COMPONENT_TAG_NAME_WORKSHEETS As String = "Worksheets"
    Public Const COMPONENT_TAG_NAME_CHARTS As String = "Charts"
    ''' <summary>
    ''' The form and report prefixes are paired with hard-coded length constants. Taking Len of the
    ''' prefix gives the same number, so removing "Form_" from "Form_Orders" leaves "Orders"
    ''' whichever is used.
    ''' </summary>
    Public Const OBJECT_TYPE_NAME_PREFIX_FORM As String = "Form_"
    ''' <summary>
    ''' Must equal Len(OBJECT_TYPE_NAME_PREFIX_FORM), which is 5 for "Form_". Change both together.
    ''' </summary>
    Public Const OBJECT_TYPE_NAME_PREFIX_FORM_LENGTH As Integer = 5
    Public Const OBJECT_TYPE_NAME_PREFIX_REPORT As String = "Report_"
    ''' <summary>
    ''' Must equal Len(OBJECT_TYPE_NAME_PREFIX_REPORT), which is 7 for "Report_". Change both
    ''' together.
    ''' </summary>
    Public Const OBJECT_TYPE_NAME_PREFIX_REPORT_LENGTH As Integer = 7

    ''' <summary>
    ''' FORM_KEY_PREFIX and REPORT_KEY_PREFIX hold the same text as the object type name prefixes
    ''' above. They are declared separately, so changing one set does not change the other.
    ''' </summary>
    Public Const FORM_KEY_PREFIX As String = "Form_"
    Public Const REPORT_KEY_PREFIX As String = "Report_"
    ''' <summary>
    ''' Every key prefix ends with an underscore, and none is a leading part of another, so a key's
    ''' prefix alone tells which component type it belongs to.
    ''' </summary>
    Public Const TABLE_KEY_PREFIX As String = "Table_"
    Public Const QUERY_KEY_PREFIX As String = "Query_"
    Public Const MACRO_KEY_PREFIX As String = "Macro_"
    Public Const WORKSHEET_KEY_PREFIX As String = "Worksheet_"
    Public Const CHART_KEY_PREFIX As String = "Chart_"
    Public Const FORM_REPORT_PROCESS_CODE As Integer = 999

    Friend Const HELP_PROVIDER_COMPONENT_NAME As String = "HelpProviderHG"
    ''' <summary>
    ''' RET_OK is zero, and RET_FAIL and RET_NOT_FOUND both have the top bit set. A test for a
    ''' negative result therefore catches both failure codes, while RET_OK stays distinct from
    ''' either.
    ''' </summary>
    Friend Const RET_OK As Integer = 0
    ''' <summary>
    ''' The hex literal has its top bit set, so as an Integer this constant is negative. Compare
    ''' results against the constant, not against a positive number.
    ''' </summary>
    Friend Const RET_FAIL As Integer = &H8003FE09
    ''' <summary>
    ''' RET_NOT_FOUND differs from RET_FAIL only in its low bits, so both are negative, and the two
    ''' can be told apart only by comparing against the exact constant.
    ''' </summary>
    Friend Const RET_NOT_FOUND As Integer = &H8003FE07
    ''' <summary>
    ''' The project type strings are readable labels, such as "MS ACCESS" or "C#". They are separate
    ''' from the braced GUID strings of the project kind constants, and one cannot be swapped for
    ''' the other.
    ''' </summary>
    Friend Const PROJECT_TYPE_VB6 As String = "VB6"
    Friend Const PROJECT_TYPE_MS_ACCESS As String = "MS ACCESS"
    Friend Const PROJECT_TYPE_VS_NET As String = "VS.NET"
    Friend Const PROJECT_TYPE_VB_NET As String = "VB.NET"
    Friend Const PROJECT_TYPE_CS As String = "C#"
    Friend Const PROJECT_TYPE_JS As String = "J#"
    Friend Const PROJECT_TYPE_CPP As String = "C++"
    Friend Const PROJECT_TYPE_ASP_NET As String = "ASP.NET"
    ''' <summary>
    ''' The kind GUIDs are stored with braces and in upper case. Comparisons made in this file
    ''' ignore case because of Option Compare Text, but code in other files follows its own Option
    ''' Compare setting.
    ''' </summary>
    Friend Const PROJECT_KIND_VB_NET As String = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
    Friend Const PROJECT_KIND_CS As String = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
    Friend Const PROJECT_KIND_JS As String = "{E6FDF86B-F3D1-11D4-8576-0002A516ECE8}"
    Friend Const PROJECT_KIND_CPP As String = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
    Friend Const PROJECT_KIND_ASP_NET As String = "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
    Friend Const PROJECT_ITEM_IS_FILE As String = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"

    ''' <summary>
    ''' These window and display values are plain Integer constants rather than an enum. They are
    ''' not listed in numeric order: CodeWindow is 0, and the values run up to ToolWindow at 15.
    ''' Each value is fixed, so none may be renumbered.
    ''' </summary>
    Friend Const VBIDE_vbext_VBADisplayModel_vbext_dm_MDI As Integer = 1
    Friend Const VBIDE_vbext_WindowState_vbext_ws_Maximize As Integer = 2
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Find As Integer = 8
    Friend Const VBIDE_vbext_WindowType_vbext_wt_FindReplace As Integer = 9
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Toolbox As Integer = 10
    Friend Const VBIDE_vbext_WindowType_vbext_wt_LinkedWindowFrame As Integer = 11
    Friend Const VBIDE_vbext_WindowType_vbext_wt_MainWindow As Integer = 12
    Friend Const VBIDE_vbext_WindowType_vbext_wt_CodeWindow As Integer = 0
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Designer As Integer = 1
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Browser As Integer = 2
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Watch As Integer = 3
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Locals As Integer = 4
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Immediate As Integer = 5
    Friend Const VBIDE_vbext_WindowType_vbext_wt_ProjectWindow As Integer = 6
    Friend Const VBIDE_vbext_WindowType_vbext_wt_PropertyWindow As Integer = 7
    Friend Const VBIDE_vbext_WindowType_vbext_wt_Preview As Integer = 13
    Friend Const VBIDE_vbext_WindowType_vbext_wt_ColorPalette As Integer = 14
    Friend Const VBIDE_vbext_WindowType_vbext_wt_ToolWindow As Integer = 15
    Friend Const ADD_IN_TITLE As String = "BrireRen Add-In for Visual Studio"
    Friend Const ADD_IN_SUPPORT_URL As String = "support@vendor.example"
    Friend Const GUI_OBJECT_SUBTYPE_USERCONTROL As String = "UserControl"
    Friend Const GUI_OBJECT_SUBTYPE_USERDOCUMENT As String = "UserDocument"
    Friend Const COMPONENT_TYPE_NAME_WPF_DESIGNER As String = "Designer"
    Friend Const HELP_INDEX_VALUE_MAX_LEN As Integer = 32
    Friend Const XML_FORM_ROOT_NODE_TAG As String = "MyXaml"
    Friend Const BORDER_WIDTH_MULTIPLIER As Integer = 4

    ''' <summary>
    ''' eNotInitialized is 0, which is the value an unassigned variable of this enum already holds.
    ''' </summary>
    Friend Enum eAddinApplication
        eNotInitialized = 0
        ''' <summary>
        ''' Each member has an explicit value, so inserting a new application in the middle would
        ''' not shift the numbers of the existing ones.
        ''' </summary>
        eVB = 1
        eWord = 2
        eExcel = 3
        eAccess = 4
        eVSNet = 5
    End Enum

    ''' <summary>
    ''' The two ways of identifying a control line up by spelling with the strprpCaption and
    ''' strprpName property names just below.
    ''' </summary>
    Friend Enum eIdentifyControls
        eCaption = 0
        eName = 1
    End Enum

    Friend Const strprpCaption As String = "Caption"
    Friend Const strprpName As String = "Name"
    ''' <summary>
    ''' These name prefixes are short and lower case, such as "frm_", unlike the "Form_" and
    ''' "Report_" prefixes above. The two sets do not hold the same text.
    ''' </summary>
    Friend Const strprpDIALOG_ As String = "dlg_"
    Friend Const strprpFORM_ As String = "frm_"
    Friend Const strprpREPORT_ As String = "rpt_"
    ''' <summary>
    ''' Every strext constant carries its leading dot, so "Help" &amp; strextCHM gives "Help.chm".
    ''' The STR_PICTURE_TYPE values further down have no dot and need one added before they can
    ''' serve as an extension.
    ''' </summary>
    Friend Const strextHGP As String = ".hgp"
    Friend Const strextCHM As String = ".chm"
    Friend Const strextHHC As String = ".hhc"
    Friend Const strextHHK As String = ".hhk"
    Friend Const strextHHP As String = ".hhp"
    Friend Const strextBMP As String = ".bmp"
    Friend Const strextJPG As String = ".jpg"
    Friend Const strextPNG As String = ".png"
    Friend Const strextDOC As String = ".doc"
    Friend Const strextXML As String = ".xml"
    ''' <summary>
    ''' The picture type names are listed png, bmp, jpg, the same order as eSavedPng 0, eSavedBitmap
    ''' 1 and eSavedJpeg 2 in eSavePicture below.
    ''' </summary>
    Friend Const STR_PICTURE_TYPE_PNG As String = "png"
    Friend Const STR_PICTURE_TYPE_BMP As String = "bmp"
    Friend Const STR_PICTURE_TYPE_JPG As String = "jpg"
    Friend Const strextHTM As String = ".htm"

    ''' <summary>
    ''' eNotSaved is -1, so every saved format is 0 or more and 0 does not mean "not saved".
    ''' </summary>
    Friend Enum eSavePicture
        eNotSaved = -1
        eSavedPng = 0
        eSavedBitmap = 1
        eSavedJpeg = 2
    End Enum

    ''' <summary>
    ''' The icon indexes run 0 to 6 with no gaps. They are a separate numbering from
    ''' OBJECT_TYPE_FORM and OBJECT_TYPE_REPORT, so a form has icon index 5 but object type 2.
    ''' </summary>
    Friend Const ICON_IDX_CLOSED_BOOK As Integer = 0
    Friend Const ICON_IDX_SKIPPED As Integer = 1
    Friend Const ICON_IDX_OPENED_BOOK As Integer = 2
    Friend Const ICON_IDX_DOCUMENT As Integer = 3
    Friend Const ICON_IDX_DOCUMENT1 As Integer = 4
    Friend Const ICON_IDX_FORM As Integer = 5
    Friend Const ICON_IDX_REPORT As Integer = 6

    ''' <summary>
    ''' pcstrXMLTagForms and pcstrXMLTagReports hold the same text as COMPONENT_TAG_NAME_FORMS and
    ''' COMPONENT_TAG_NAME_REPORTS, but they are declared on their own and do not follow changes
    ''' made to those.
    ''' </summary>
    Friend Const pcstrXMLTagProject As String = "Project"
    Friend Const pcstrXMLTagDialogs As String = "Dialogs"
    Friend Const pcstrXMLTagForms As String = "Forms"
    Friend Const pcstrXMLTagReports As String = "Reports"
    Friend Const pcstrAllDialogs As String = "All Dialogs"
    Friend Const pcstrAllForms As String = "All Forms"
    Friend Const pcstrAllReports As String = "All Reports"
    ''' <summary>
    ''' These attribute fragments carry a leading and a trailing space. They can be joined between
    ''' other attributes without adding separators.
    ''' </summary>
    Friend Const pcstrHiddenTrue As String = " hidden=""true"" "
    ''' <summary>
    ''' Both icon fragments follow the same spacing rule as pcstrHiddenTrue, so any of the three can
    ''' be concatenated in sequence.
    ''' </summary>
    Friend Const pcstrIconForm As String = " icon=""form"" "
    Friend Const pcstrIconReport As String = " icon=""report"" "
    ''' <summary>
    ''' The head, the two brackets and the key names are kept as separate pieces rather than one
    ''' fixed template, so the key set can change without touching the others.
    ''' </summary>
    Friend Const pcstrHHCCommentHead As String = "HelpGen:"
    Friend Const pcstrHHCCommentLeftBracket As String = "{"
    Friend Const pcstrHHCCommentRightBracket As String = "}"
    Friend Const pcstrHHCCommentVersion As String = "Version"
    Friend Const pcstrHHCCommentSourceApp As String = "SourceApp"
    Friend Const pcstrHHCCommentSourceObjectType As String = "SourceObjectType"
    Friend Const pcstrHHCCommentSkipped As String = "Skipped"
    Friend Const pcstrHHCCommentIndexes As String = "Indexes"
    Friend Const pcstrHHCCommentExtraValue As String = "ExtraValue"
    Friend Const pcstrHHCCommentProcessCode As String = "ProcessCode"
    Friend Const pcstrHHCCommentHidden As String = "Hidden"
    ''' <summary>
    ''' The source object type names include "Dialog" and "Control", which have no
    ''' COMPONENT_TYPE_NAME counterpart. "Form" and "Report" repeat the text of
    ''' COMPONENT_TYPE_NAME_FORM and COMPONENT_TYPE_NAME_REPORT.
    ''' </summary>
    Friend Const pcstrSourceObjectTypeDialog As String = "Dialog"
    Friend Const pcstrSourceObjectTypeForm As String = "Form"
    Friend Const pcstrSourceObjectTypeReport As String = "Report"
    Friend Const pcstrSourceObjectTypeControl As String = "Control"

    ''' <summary>
    ''' The undo stack limit is 16 entries.
    ''' </summary>
    Friend Const TREEVIEW_OPERATION_UNDO_STACK_MAX_LENGTH As Integer = 16

    ''' <summary>
    ''' The operation codes are plain strings, and several contain spaces, such as "Paste Special"
    ''' and "Edit Node Index". Compare them only against these constants and do not split them on
    ''' spaces.
    ''' </summary>
    Friend Const TREEVIEW_OPERATION_CODE_UNDO As String = "Undo"
    Friend Const TREEVIEW_OPERATION_CODE_MOVE_NODE As String = "MoveNode"
    Friend Const TREEVIEW_OPERATION_CODE_CUT As String = "Cut"
    Friend Const TREEVIEW_OPERATION_CODE_COPY As String = "Copy"
    Friend Const TREEVIEW_OPERATION_CODE_PASTE As String = "Paste"
    Friend Const TREEVIEW_OPERATION_CODE_PASTE_SPECIAL As String = "Paste Special"
    Friend Const TREEVIEW_OPERATION_CODE_DELETE As String = "Delete"
    Friend Const TREEVIEW_OPERATION_CODE_NEW As String = "New"
    Friend Const TREEVIEW_OPERATION_CODE_EDIT As String = "Edit"
    Friend Const TREEVIEW_OPERATION_CODE_UP As String = "Up"
    Friend Const TREEVIEW_OPERATION_CODE_DOWN As String = "Down"
    Friend Const TREEVIEW_OPERATION_CODE_LEFT As String = "Left"
    Friend Const TREEVIEW_OPERATION_CODE_RIGHT As String = "Right"

    Friend Const TREEVIEW_OPERATION_CODE_GET_HHC As String = "HHC"
    Friend Const TREEVIEW_OPERATION_CODE_GET_XML As String = "XML"
    Friend Const TREEVIEW_OPERATION_CODE_EDIT_NODE_INDEX As String = "Edit Node Index"

    ''' <summary>
    ''' The temporary list file name is a bare file name with no folder, so its location depends on
    ''' the folder it is combined with.
    ''' </summary>
    Friend Const HTML_FILES_LIST_TEMP_FILE_NAME As String = "~htmlFiles.txt"

    ''' <summary>
    ''' Several XML keys differ from their constant names, for example XML_KEY_GETTING_STARTED is
    ''' "GetStart" and XML_KEY_REG_AND_SUPPORT is "RegSupport". Always use the constant rather than
    ''' spelling the key out.
    ''' </summary>
    Friend Const XML_KEY_PROJECT As String = "Project"
    Friend Const XML_KEY_GETTING_STARTED As String = "GetStart"
    Friend Const XML_KEY_INSTALLATION As String = "Install"
    Friend Const XML_KEY_STARTING_PROGRAM As String = "StartProgram"
    Friend Const XML_KEY_TUTORIAL As String = "Tutorial"
    Friend Const XML_KEY_DIALOGS As String = "Dialogs"
    Friend Const XML_KEY_REG_AND_SUPPORT As String = "RegSupport"
    Friend Const XML_KEY_REGISTRATION As String = "Registration"
    Friend Const XML_KEY_SUPPORT As String = "Support"
    Friend Const XML_KEY_COPYRIGHT As String = "Copyright"

    ''' <summary>
    ''' These are absolute paths on a fixed drive. TESTING_FOLDER ends with a backslash, but
    ''' TESTING_TARGET_FOLDER does not, so each needs different handling when a file name is
    ''' appended.
    ''' </summary>
    Friend Const TESTING_FOLDER As String = "f:\!code-vb\Testing\"
    Friend Const TESTING_FILE_FULLPATH As String = "f:\!code-vb\Testing\testing.txt"
    Friend Const TESTING_TARGET_FOLDER As String = "f:\!code-vb\Testing\HelpGen\CHM"

    ''' <summary>
    ''' The object type codes are declared out of order but cover 0 to 4 with no gaps: table 0,
    ''' query 1, form 2, report 3, macro 4.
    ''' </summary>
    Friend Const OBJECT_TYPE_FORM As Integer = 2
    Friend Const OBJECT_TYPE_REPORT As Integer = 3
    Friend Const OBJECT_TYPE_TABLE As Integer = 0
    Friend Const OBJECT_TYPE_QUERY As Integer = 1
    Friend Const OBJECT_TYPE_MACRO As Integer = 4

    ''' <summary>
    ''' Only two view codes exist: normal is 0 and design is 1.
    ''' </summary>
    Friend Const OBJECT_VIEW_NORMAL As Integer = 0
    Friend Const OBJECT_VIEW_DESIGN As Integer = 1

    'defs for XML parsers
    Friend Const XML_CONTROL_TYPE_LABEL As String = "Label"
    Friend Const XML_CONTROL_TYPE_COMMAND_BUTTON As String = "CommandButton"
    Friend Const XML_CONTROL_TYPE_CHECK_BOX As String = "CheckBox"
    Friend Const XML_CONTROL_TYPE_TAB_PAGE As String = "TabPage"
    Friend Const XML_CONTROL_TYPE_TAB_CONTROL As String = "TabControl"
    ''' <summary>
    ''' Three tab container names are kept apart: TabControl, SSTab and TabStrip. A check for one
    ''' does not match the others, so code that handles every tab container must test all three.
    ''' </summary>
    Friend Const XML_CONTROL_TYPE_TAB_CONTROL_SSTAB As String = "SSTab"
    Friend Const XML_CONTROL_TYPE_TABSTRIP As String = "TabStrip"
    Friend Const XML_CONTROL_TYPE_FRAME As String = "Frame"
    Friend Const XML_CONTROL_TYPE_SHAPE As String = "Shape"
    Friend Const XML_CONTROL_TYPE_GROUP_BOX As String = "GroupBox"
    Friend Const XML_CONTROL_TYPE_PICTURE_BOX As String = "PictureBox"
    Friend Const XML_CONTROL_TYPE_OPTION_GROUP As String = "OptionGroup"
    Friend Const XML_CONTROL_TYPE_SUBFORM As String = "Subform"
    Friend Const XML_CONTROL_TYPE_SUBREPORT As String = "Subreport"
    Friend Const XML_CONTROL_TYPE_PANEL As String = "Panel"
    Friend Const XML_CONTROL_TYPE_MAINMENU As String = "MainMenu"
    Friend Const XML_CONTROL_TYPE_MENU_STRIP As String = "MenuStrip"
    Friend Const XML_CONTROL_TYPE_TOOL_STRIP As String = "ToolStrip"
    Friend Const XML_CONTROL_TYPE_DATA_GRID_VIEW As String = "DataGridView"
    Friend Const XML_CONTROL_TYPE_TOOLBAR As String = "Toolbar"
    Friend Const XML_CONTROL_TYPE_TOOLBAR_BUTTON As String = "ToolbarButton"

    'additional defs for xml parsing (new design)
    Friend Const XML_CONTROL_TYPE_FORM_VIEW As String = "FormView"
    Friend Const XML_CONTROL_TYPE_TABLE_LAYOUT_PANEL As String = "TableLayoutPanel"
    Friend Const XML_CONTROL_TYPE_FLOW_LAYOUT_PANEL As String = "FlowLayoutPanel"
    Friend Const XML_CONTROL_TYPE_SPLITTER_PANEL As String = "SplitterPanel"
    Friend Const XML_CONTROL_TYPE_SPLIT_CONTAINER As String = "SplitContainer"
    Friend Const XML_CONTROL_TYPE_STATUS_STRIP As String = "StatusStrip"
    Friend Const XML_CONTROL_TYPE_CONTEXT_MENU_STRIP As String = "ContextMenuStrip"
    Friend Const XML_CONTROL_TYPE_TOOL_STRIP_CONTAINER As String = "ToolStripContainer"
    Friend Const XML_CONTROL_TYPE_TOOL_STRIP_CONTENT_PANEL As String = "ToolStripContentPanel"

    ''' <summary>
    ''' Mode 0 opens the screenshot dialog on its options, and mode 1 takes a shot.
    ''' </summary>
    Friend Const SCREENSHOT_DIALOG_OPEN_MODE_OPTIONS As Integer = 0
    Friend Const SCREENSHOT_DIALOG_OPEN_MODE_TAKE As Integer = 1
    '-- Submenu strings ---------------------------------------------------------
    Friend Const ADD_IN_MAIN_MENU As String = "Help &Generator"
    ''' <summary>
    ''' In each menu caption the "&amp;" marks the next letter as the keyboard access key, so
    ''' "&amp;New Help Project" makes N the access key and the "&amp;" itself is not shown.
    ''' </summary>
    Friend Const ADD_IN_SUBMENU_NEW_PROJECT As String = "&New Help Project"
    Friend Const ADD_IN_SUBMENU_OPEN_PROJECT As String = "&Open Help Project..."
    Friend Const ADD_IN_SUBMENU_NEW_WIZARD As String = "&Wizard..."
    Friend Const ADD_IN_SUBMENU_EDITOR As String = "&Editor..."
    Friend Const ADD_IN_SUBMENU_WIZARD As String = "&Generator..."
    Friend Const ADD_IN_SUBMENU_SCREENSHOT As String = "Take &Screenshot"
    Friend Const ADD_IN_SUBMENU_SCREENSHOT_OPTIONS As String = "Screenshot &Options..."
    Friend Const ADD_IN_SUBMENU_RECOMPILE_HTML_HELP_PROJECT As String = "&Recompile Help Project"
    Friend Const ADD_IN_SUBMENU_OPEN_HTML_HELP As String = "Open &Help"
    Friend Const ADD_IN_SUBMENU_OPEN_HTML_HELP_PROJECT As String = "Open Help &Project"
    Friend Const ADD_IN_SUBMENU_OPEN_HTML_HELP_PROJECT_INDEX As String = "Open Help &Index"
    Friend Const ADD_IN_SUBMENU_OPEN_HTML_HELP_FOLDER As String = "&Explore Help Folder"
    Friend Const ADD_IN_SUBMENU_MSWORDEXPORT As String = "Export to &Word"
    Friend Const ADD_IN_SUBMENU_LICENSE As String = "&License..."
    Friend Const ADD_IN_SUBMENU_HELP_TOPICS As String = "Help &Contents"
    Friend Const ADD_IN_SUBMENU_ABOUT As String = "&About..."

    ' ids of menu icons
    Friend Const MENU_ICON_ID_GENERATOR As Integer = 1010
    ''' <summary>
    ''' The icon IDs go up in steps of 10, but not in menu order: OPEN_HELP_PROJECT_INDEX is 1090
    ''' and OPEN_PROJECT is 1100. MENU_ICON_HELP_TOPICS and MENU_ICON_OPEN_PROJECT lack the _ID_
    ''' part of the other names.
    ''' </summary>
    Friend Const MENU_ICON_ID_SNAPSHOT As Integer = 1020
    Friend Const MENU_ICON_ID_OPEN_HELP As Integer = 1030
    Friend Const MENU_ICON_ID_OPEN_HELP_PROJECT As Integer = 1040
    Friend Const MENU_ICON_ID_OPEN_HELP_PROJECT_INDEX As Integer = 1090
    Friend Const MENU_ICON_ID_OPEN_HELP_FOLDER As Integer = 1050
    Friend Const MENU_ICON_ID_RECOMPILE_HELP As Integer = 1060
    Friend Const MENU_ICON_ID_MSWORDEXPORT As Integer = 1070
    Friend Const MENU_ICON_HELP_TOPICS As Integer = 1080
    Friend Const MENU_ICON_OPEN_PROJECT As Integer = 1100

    Friend Const ADD_IN_TASK_GENERATE_HELP As Integer = 1
    ''' <summary>
    ''' Both redirection file names are looked up in the Redirect folder under App_Path by
    ''' GetRedirectedValue.
    ''' </summary>
    Friend Const REDIRECTED_SETTINGS_FOLDER_LINK_FILENAME As String = "Settings.rdt"

    ''' <summary>
    ''' The templates redirection file sits in the same Redirect folder as Settings.rdt, and it is
    ''' the one TemplateFilesFolder reads.
    ''' </summary>
    Friend Const REDIRECTED_TEMPLATES_FOLDER_LINK_FILENAME As String = "Templates.rdt"

    ''' <summary>
    ''' The values are the VB6 ScaleMode codes, for example twips = 1 and pixels = 3, so they must
    ''' not be renumbered.
    ''' </summary>
    Friend Enum ScaleModeConstants
        vbCentimeters = 7
        vbCharacters = 4
        vbContainerPosition = 9
        vbContainerSize = 10
        vbHimetric = 8
        vbInches = 5
        vbMillimeters = 6
        vbPixels = 3
        vbPoints = 2
        vbTwips = 1
        vbUser = 0
    End Enum
    ''' <summary>
    ''' Each member has an explicit value, not a position in the list, so reordering or inserting
    ''' members leaves the existing values unchanged.
    ''' </summary>
    Friend Enum AccCommandBarControls
        GRID = 966
        RULER = 967
        TOOLBOX = 548
        FIELD_LIST_WINDOW = 501
        PAGE_HEADER_FOOTER = 556
        FORM_HEADER_FOOTER = 557
        REPORT_HEADER_FOOTER = 574
        PROPERTIES_WINDOW = 222
    End Enum

    ''' <summary>
    ''' This is the folder of the executing assembly file, the add-in itself, not the host
    ''' application's folder. It is worked out again on every read.
    ''' </summary>
    Friend ReadOnly Property App_Path() As String
        Get
            Dim fi As System.IO.FileInfo
            ' Assembly.Location is the full path of the loaded add-in file, and FileInfo is used
            ' only to reach its directory.
            fi = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            ' Directory.FullName has no trailing separator, so a file at ...\Addins\AddIn.dll
            ' gives ...\Addins. Callers use Path.Combine rather than joining strings by hand.
            Return fi.Directory.FullName
        End Get
    End Property
    ''' <summary>
    ''' APP_TITLE only returns ADD_IN_TITLE, so changing that constant changes every title built
    ''' from this property.
    ''' </summary>
    Friend ReadOnly Property APP_TITLE() As String
        Get
            Return ADD_IN_TITLE
        End Get
    End Property

    ''' <summary>
    ''' The version string is rebuilt on each read from the add-in file's version resource.
    ''' </summary>
    Friend ReadOnly Property APP_VERSION() As String
        Get
            Return System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
        End Get
    End Property

    Friend ReadOnly Property APP_TITLE_AND_VERSION() As String
        Get
            ' For version 2.1.45 the result is "BrireRen Add-In for Visual Studio v.2.1.45".
            Return APP_TITLE & " v." & APP_VERSION
        End Get
    End Property

    ''' <summary>
    ''' Returns the first line of the file App_Path\Redirect\&lt;name&gt;, trimmed. The result is ""
    ''' when the file is missing or empty, or when any exception occurs, because every exception is
    ''' swallowed. It never returns Nothing.
    ''' </summary>
    Private Function GetRedirectedValue(ByVal vstrRedirectionFileName As String) As String

        Dim strRetVal As String
        Dim inFileNum As Short
        ' strValue gets its "" value here, before the Try. This means the return at the end has a
        ' defined value even when an exception is thrown before anything is read.
        Dim strValue As String = ""
        Dim strRedirectionFilesFolder As String
        Dim strRedirectionFile As String

        Try
            strRetVal = ""
            ' The folder is built from App_Path each call, so a name of "Templates.rdt" resolves
            ' to App_Path\Redirect\Templates.rdt.
            strRedirectionFilesFolder = System.IO.Path.Combine(App_Path, "Redirect")
            strRedirectionFile = System.IO.Path.Combine(strRedirectionFilesFolder, vstrRedirectionFileName)

            ' File.Exists returns False for a missing file instead of throwing, so a missing file
            ' goes straight to returning "".
            If System.IO.File.Exists(strRedirectionFile) Then
                ' FreeFile picks a file number that is not in use, so this does not clash with
                ' other open VB-style file handles.
                inFileNum = FreeFile()
                FileOpen(inFileNum, strRedirectionFile, OpenMode.Input)
                ' On an empty file EOF is already True, so no line is read and the result stays
                ' "".
                If Not EOF(inFileNum) Then
                    strValue = LineInput(inFileNum)
                    ' LineInput already drops the line ending. The Replace and Trim remove any
                    ' leftover CR/LF pair and surrounding spaces, so a path written with trailing
                    ' blanks still matches.
                    strValue = Trim(Replace(strValue, vbCrLf, ""))
                End If
                ' Only the first line is ever read. Any further lines in the file are ignored.
                FileClose(inFileNum)
            End If

        Catch ex As Exception

        End Try

        ' This runs after the Try block, so if an exception comes after the line has been read and
        ' trimmed, that value is still returned instead of "".
        strRetVal = strValue

        Return strRetVal

    End Function

    ''' <summary>
    ''' Returns the redirected templates folder if one is set, otherwise App_Path\Templates. The
    ''' folder is not checked for existence in either case.
    ''' </summary>
    Friend Function TemplateFilesFolder() As String
        Dim strApplicationRoot As String
        Dim strRedirectionValue As String

        ' An empty result, from a missing, empty or unreadable redirection file or from a blank
        ' first line, leads to the default folder below.
        strRedirectionValue = GetRedirectedValue(REDIRECTED_TEMPLATES_FOLDER_LINK_FILENAME)
        ' A nonzero Length counts as True here, so any non-blank first line wins and is returned
        ' exactly as written, even if it is a relative path.
        If strRedirectionValue.Length Then
            Return strRedirectionValue
        Else ' no redirections - apply default rule
            ' App_Path is worked out again here, so the default follows the add-in file's current
            ' location.
            strApplicationRoot = App_Path
            ' With no redirection the result is App_Path\Templates, with no trailing separator.
            Return System.IO.Path.Combine(strApplicationRoot, "Templates")
        End If

    End Function

End Module
