/*
 * Converts one [WINDOWS] line, written as name=value with comma-separated fields, to and from a
 * Window. Read splits the value into twelve leading fields, an optional bracketed position
 * rectangle and seven trailing fields. ToString joins the properties back in the same order. Text
 * fields lose their double quotes on reading and get them back on writing when non-empty, while
 * flag and button fields are handed to their own types as raw text.
 */
using System;
using System.Linq;

namespace HHPEditor
{
    public class Window
    {
        //Window properties
        private const int CountBeforeRect = 12;
        /// <summary>
        /// These are the field counts on either side of the rectangle slot; Read uses them only
        /// when the line has no '['.
        /// </summary>
        private const int CountAfterRect = 7;

        //Type name=
        private string _WindowType;
        public string WindowType { get { return _WindowType; } set { _WindowType = value; } }

        //"<title bar text>",
        private string _TitleBar;
        public string TitleBar { get { return _TitleBar; } set { _TitleBar = value; } }

        //"<toc file>",
        private string _TOCFile;
        public string TOCFile { get { return _TOCFile; } set { _TOCFile = value; } }

        //"<index file>",
        private string _IndexFile;
        public string IndexFile { get { return _IndexFile; } set { _IndexFile = value; } }

        //"<default file>",
        private string _DefaultFile;
        public string DefaultFile { get { return _DefaultFile; } set { _DefaultFile = value; } }

        //"<home button file>",
        private string _HomeButtonFile;
        public string HomeButtonFile { get { return _HomeButtonFile; } set { _HomeButtonFile = value; } }

        //"<jump1 button file>",
        private string _Jump1ButtonFile;
        public string Jump1ButtonFile { get { return _Jump1ButtonFile; } set { _Jump1ButtonFile = value; } }

        //"<jump1 button text>",
        private string _Jump1ButtonText;
        public string Jump1ButtonText { get { return _Jump1ButtonText; } set { _Jump1ButtonText = value; } }

        //"<jump2 button file>",
        private string _Jump2ButtonFile;
        public string Jump2ButtonFile { get { return _Jump2ButtonFile; } set { _Jump2ButtonFile = value; } }

        //"<jump2 button text>",
        private string _Jump2ButtonText;
        public string Jump2ButtonText { get { return _Jump2ButtonText; } set { _Jump2ButtonText = value; } }

        //<window navigation pane styles IntEnabled in hexadecimal]>
        private NavigationPaneStyles _NavigationPaneStyles;
        public NavigationPaneStyles NavigationPaneStyles { get { return _NavigationPaneStyles; } set { _NavigationPaneStyles = value; } }

        //<navigation pane width IntEnabled in pixels>,
        private int? _NavigationPaneWidth;
        public int? NavigationPaneWidth { get { return _NavigationPaneWidth; } set { _NavigationPaneWidth = value; } }

        //<buttons to show [IntEnabled in hexadecimal]>,
        private Buttons _ButtonsToShow;
        public Buttons ButtonsToShow { get { return _ButtonsToShow; } set { _ButtonsToShow = value; } }

        //<window position: upper left x, upper left y, lower right x, lower right y, IntEnabled in pixels]>,
        private Rect _WindowPosition;
        public Rect WindowPosition { get { return _WindowPosition; } set { _WindowPosition = value; } }

        //<style flags IntEnabled in hexadecimal]>,
        private StyleFlags _StyleFlags;
        /// <summary>
        /// StyleFlags, ExtendedStyleFlags, WindowShowState and the last two fields are private, so
        /// outside code reaches them only through Read and ToString.
        /// </summary>
        private StyleFlags StyleFlags { get { return _StyleFlags; } set { _StyleFlags = value; } }

        //<extended style flags IntEnabled in hexadecimal]>,
        private ExtendedStyleFlags _ExtendedStyleFlags;
        private ExtendedStyleFlags ExtendedStyleFlags { get { return _ExtendedStyleFlags; } set { _ExtendedStyleFlags = value; } }

        //<window show state],
        private string _WindowShowState;	//SW_HIDE, SW_MINIMIZE, SW_RESTORE, SW_SHOW, SW_SHOWMAXIMIZED, and SW_SHOWMINIMIZED
        private string WindowShowState { get { return _WindowShowState; } set { _WindowShowState = value; } }

        //<navigation pane initially closed>,
        private string _NavigationPaneInitiallyClosed;
        public string NavigationPaneInitiallyClosed { get { return _NavigationPaneInitiallyClosed; } set { _NavigationPaneInitiallyClosed = value; } }

        //<default navigation pane]>,
        private string _DefaultNavigationPane;
        public string DefaultNavigationPane { get { return _DefaultNavigationPane; } set { _DefaultNavigationPane = value; } }

        //<navigation pane tabs position]>,
        private string _NavigationPaneTabsPosition;
        private string NavigationPaneTabsPosition { get { return _NavigationPaneTabsPosition; } set { _NavigationPaneTabsPosition = value; } }

        //<IDs in WM_NOTIFY messages]
        private string _IDinWM_NOTIFYmessages;
        private string IDinWM_NOTIFYmessages { get { return _IDinWM_NOTIFYmessages; } set { _IDinWM_NOTIFYmessages = value; } }

        private string DoubleQuotesOrNothing(string str)
        {
            // An unset or empty text field is written as nothing between its commas.
            if (str.IsNullOrEmpty()) return "";
            else return str.BetweenDoubleQuotes();
        }
        public override string ToString()
        {
            // Emits the fields in the order Read consumes them. A null NavigationPaneWidth prints
            // as an empty field, since Nullable ToString gives an empty string.
            return WindowType + "="
                + DoubleQuotesOrNothing(TitleBar) + ","
                + DoubleQuotesOrNothing(TOCFile) + ","
                + DoubleQuotesOrNothing(IndexFile) + ","
                + DoubleQuotesOrNothing(DefaultFile) + ","
                + DoubleQuotesOrNothing(HomeButtonFile) + ","
                + DoubleQuotesOrNothing(Jump1ButtonFile) + ","
                + DoubleQuotesOrNothing(Jump1ButtonText) + ","
                + DoubleQuotesOrNothing(Jump2ButtonFile) + ","
                + DoubleQuotesOrNothing(Jump2ButtonText) + ","
                + this.NavigationPaneStyles.ToString() + ","
                + NavigationPaneWidth.ToString() + ","
                + ButtonsToShow.ToString() + ","
                + WindowPosition.ToString() + ","
                + this.StyleFlags.ToString() + ","
                + this.ExtendedStyleFlags.ToString() + ","
                + WindowShowState + ","
                + NavigationPaneInitiallyClosed + ","
                + DefaultNavigationPane + ","
                + NavigationPaneTabsPosition + ","
                + IDinWM_NOTIFYmessages;
        }

        public bool Read(string win)
        {
            string[] parameters, tmpArr1, tmpArr2, attributes, points, segments;
            string tmpStr;

            // Only the parts before the first and second '=' are used, so a title containing '='
            // is cut there.
            parameters = win.Split('=');
            // A '[' marks the position rectangle; with none, the split yields one part and the
            // no-rectangle case applies.
            tmpArr1 = parameters[1].Split('[');
            attributes = new string[CountBeforeRect];
            segments = new string[CountAfterRect];

            switch (tmpArr1.Length)
            {
                case 1: //No rect
                    tmpArr2 = tmpArr1[0].Split(',');
                    // For a value of 20 fields f0..f19, where f12 is the empty rectangle slot,
                    // attributes get f0..f11. Reversing, taking seven and reversing again gives
                    // segments f13..f19 in order. Fewer than twelve fields makes Array.Copy throw.
                    Array.Copy(tmpArr2, attributes, CountBeforeRect);
                    Array.Reverse(tmpArr2);
                    Array.Copy(tmpArr2, segments, CountAfterRect);
                    Array.Reverse(segments);
                    break;

                default: //With Rect
                    // In "a,...,k,[0,0,800,600], 0x0,..." the part after '[' splits at ']' into
                    // the four coordinates and the tail. The tail is trimmed and its leading comma
                    // removed before it is split into the seven trailing fields.
                    tmpArr2 = tmpArr1[1].Split(']');
                    // The text before '[' ends with a comma, so this gives an extra empty last
                    // element that is never read.
                    attributes = tmpArr1[0].Split(',');
                    points = tmpArr2[0].Split(',');
                    tmpStr = tmpArr2[1].TrimStart().Substring(1);
                    segments = tmpStr.Split(',');
                    // int.Parse throws on a non-numeric coordinate, and fewer than four points
                    // throws on indexing; either exception ends the caller's read.
                    WindowPosition = new HHPEditor.Rect() { Left = int.Parse(points[0]), Top = int.Parse(points[1]), Right = int.Parse(points[2]), Bottom = int.Parse(points[3]) };
                    break;
            }

            // The type name is kept exactly as written before '=' and becomes the key in
            // HHP.Windows.
            WindowType = parameters[0];
            // Quoted text fields are unquoted here; ToString adds the quotes back.
            TitleBar = attributes[0].TrimDoubleQuotes();
            TOCFile = attributes[1].TrimDoubleQuotes();
            IndexFile = attributes[2].TrimDoubleQuotes();
            DefaultFile = attributes[3].TrimDoubleQuotes();
            HomeButtonFile = attributes[4].TrimDoubleQuotes();
            Jump1ButtonFile = attributes[5].TrimDoubleQuotes();
            Jump1ButtonText = attributes[6].TrimDoubleQuotes();
            Jump2ButtonFile = attributes[7].TrimDoubleQuotes();
            Jump2ButtonText = attributes[8].TrimDoubleQuotes();
            this.NavigationPaneStyles = new NavigationPaneStyles(attributes[9]);

            // An empty width field leaves NavigationPaneWidth null; otherwise it must be a plain
            // integer or int.Parse throws.
            if (!attributes[10].IsNullOrEmpty()) NavigationPaneWidth = int.Parse(attributes[10]);

            ButtonsToShow = new Buttons(attributes[11]);
            // Segments 0 and 1 are the flag texts handed to their types; segments 2 to 6 are
            // stored as raw strings.
            this.StyleFlags = new StyleFlags(segments[0]);
            this.ExtendedStyleFlags = new ExtendedStyleFlags(segments[1]);
            WindowShowState = segments[2];
            NavigationPaneInitiallyClosed = segments[3];
            DefaultNavigationPane = segments[4];
            NavigationPaneTabsPosition = segments[5];
            IDinWM_NOTIFYmessages = segments[6];

            // Every path that does not throw returns true, so a false result never reaches
            // ProcessWINDOWS.
            return true;
        }
    }
}
