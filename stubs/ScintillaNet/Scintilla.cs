// Stand-in for ScintillaNet (the Scintilla source-code editor control, native code that cannot be had
// here): a multi-line TextBox that offers the members HtmlEditor's code view calls, doing the work
// itself on the source text: undo/redo, find and replace, selection, word wrap, fold/unfold of the
// HTML's nested blocks, caret navigation back/forward, printing, and the Win32 edit messages
// WM_CUT/WM_COPY/WM_PASTE/WM_CLEAR/EM_CANPASTE. No syntax colouring.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace ScintillaNet
{
    public enum WrapMode { None, Word }

    /// <summary>
    /// Unlike ScintillaNet, whose control hosts a native Scintilla window, this one derives from
    /// TextBox. As a result, margins and styles draw nothing. Folding swaps the shown text for a
    /// read-only summary instead of hiding lines.
    /// </summary>
    public class Scintilla : TextBox, ISupportInitialize
    {
        // Marker shown at the end of a folded header line.
        internal const string FoldMarker = " [...]";

        private bool _internal;            // text set by the control itself (fold, undo)
        private string _full;              // the whole text while some block is folded
        private bool _renderPending;
        private readonly SortedDictionary<int, int> _collapsed = new SortedDictionary<int, int>();
        private Dictionary<int, int> _foldMap;
        private int _lastSelStart = -1, _lastSelLength = -1;

        public Scintilla()
        {
            UndoRedo = new UndoRedo(this);
            FindReplace = new FindReplace(this);
            DocumentNavigation = new DocumentNavigation(this);
            LineWrap = new LineWrap(this);
            Printing = new Printing(this);
            Selection = new Selection(this);
            NativeInterface = new NativeInterface(this);
            Lines = new LineCollection(this);
            ConfigurationManager = new ConfigurationManager();
            Margins = new MarginCollection();
            Styles = new StyleCollection(this);
            Multiline = true;
            AcceptsTab = true;
            AcceptsReturn = true;
            WordWrap = false;
            HideSelection = false;
            MaxLength = int.MaxValue;
            ScrollBars = ScrollBars.Both;
            Font = new Font(FontFamily.GenericMonospace, 10F);
        }

        public new event EventHandler<EventArgs> TextChanged;
        public event EventHandler SelectionChanged;

        public UndoRedo UndoRedo { get; private set; }
        public FindReplace FindReplace { get; private set; }
        public DocumentNavigation DocumentNavigation { get; private set; }
        public LineWrap LineWrap { get; private set; }
        public Printing Printing { get; private set; }
        public Selection Selection { get; private set; }
        public NativeInterface NativeInterface { get; private set; }
        public new LineCollection Lines { get; private set; }
        public ConfigurationManager ConfigurationManager { get; private set; }
        public MarginCollection Margins { get; private set; }
        public StyleCollection Styles { get; private set; }

        /// <summary>The whole document, folded blocks included. Setting it starts a new undo history.</summary>
        public override string Text
        {
            get { return _full ?? base.Text; }
            set
            {
                _collapsed.Clear();
                _full = null;
                _renderPending = false;
                ReadOnly = false;
                SetTextInternal(value ?? string.Empty, 0);
                UndoRedo.Reset();
                DocumentNavigation.Reset();
                OnUserTextChanged();
            }
        }

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>
        /// Answers the Win32 edit messages a caller sends to the control's window:
        /// WM_CUT, WM_COPY, WM_PASTE, WM_CLEAR, EM_CANPASTE.
        /// </summary>
        public int SendMessage(int msg, int wParam, int lParam)
        {
            switch (msg)
            {
                case 0x0300: if (!ReadOnly) Cut(); return 0;
                case 0x0301: Copy(); return 0;
                case 0x0302: if (!ReadOnly) Paste(); return 0;
                case 0x0303: if (!ReadOnly) SelectedText = string.Empty; return 0;
                case 0x0432: return !ReadOnly && Clipboard.ContainsText() ? 1 : 0;
            }
            return 0;
        }

        internal void SetTextInternal(string text, int caret)
        {
            _internal = true;
            try
            {
                Select(0, 0);   // Mono's TextBox fails when its old selection outlives the old text
                base.Text = text;
                _foldMap = null;
                Select(Math.Min(Math.Max(caret, 0), base.Text.Length), 0);
            }
            finally { _internal = false; }
            CheckSelection(false);
        }

        /// <summary>A change the user made through a command (replace all, undo): recorded and reported.</summary>
        internal void ApplyEdit(string text, int caret, bool record)
        {
            if (record) UndoRedo.Record();
            SetTextInternal(text, caret);
            if (record) UndoRedo.Snapshot();
            OnUserTextChanged();
        }

        private void OnUserTextChanged()
        {
            EventHandler<EventArgs> h = TextChanged;
            if (h != null) h(this, EventArgs.Empty);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (_internal) return;
            _foldMap = null;
            UndoRedo.Changed();
            OnUserTextChanged();
            CheckSelection(true);
        }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            // The control keeps its own undo history; the text box's own must not run.
            if (keyData == (Keys.Control | Keys.Z)) { UndoRedo.Undo(); return true; }
            if (keyData == (Keys.Control | Keys.Y)) { UndoRedo.Redo(); return true; }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        protected override void OnKeyUp(KeyEventArgs e) { base.OnKeyUp(e); CheckSelection(true); }
        protected override void OnMouseUp(MouseEventArgs mevent) { base.OnMouseUp(mevent); CheckSelection(true); }

        internal void SelectAndReport(int start, int length, bool navigate)
        {
            Select(start, length);
            ScrollToCaret();
            CheckSelection(navigate);
        }

        internal void CheckSelection(bool navigate)
        {
            if (SelectionStart == _lastSelStart && SelectionLength == _lastSelLength) return;
            _lastSelStart = SelectionStart;
            _lastSelLength = SelectionLength;
            UndoRedo.CaretMoved(SelectionStart);
            if (navigate) DocumentNavigation.CaretMoved(SelectionStart);
            EventHandler h = SelectionChanged;
            if (h != null) h(this, EventArgs.Empty);
        }

        #region Folding
        internal static string[] SplitLines(string text)
        {
            return text.Split('\n');
        }

        /// <summary>Fold points of the whole text: a line where an element opens that closes on a later line.</summary>
        internal Dictionary<int, int> FoldMap
        {
            get
            {
                if (_foldMap == null) _foldMap = ComputeFolds(Text);
                return _foldMap;
            }
        }

        internal void RefreshFolds() { _foldMap = null; }

        private static readonly Regex TagRx = new Regex(@"<!--.*?-->|<(/?)([a-zA-Z][\w:.-]*)(?:[^>""']|""[^""]*""|'[^']*')*?(/?)>", RegexOptions.Singleline);
        private static readonly HashSet<string> VoidTags = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            { "area", "base", "br", "col", "embed", "hr", "img", "input", "link", "meta", "param", "source", "track", "wbr", "basefont", "frame", "isindex" };

        /// <summary>
        /// ScintillaNet takes fold points from its lexer's fold levels, but this stub finds them
        /// with a tag pattern over the whole text. An opening tag gives a fold only when a matching
        /// close tag on a later line is found. Void and self-closed tags never fold.
        /// </summary>
        internal static Dictionary<int, int> ComputeFolds(string text)
        {
            var folds = new Dictionary<int, int>();
            var lineStarts = new List<int> { 0 };
            for (int i = 0; i < text.Length; i++) if (text[i] == '\n') lineStarts.Add(i + 1);
            Func<int, int> lineOf = pos =>
            {
                int idx = lineStarts.BinarySearch(pos);
                return idx >= 0 ? idx : ~idx - 1;
            };
            var stack = new List<KeyValuePair<string, int>>();
            foreach (Match m in TagRx.Matches(text))
            {
                if (!m.Groups[2].Success)
                {
                    // A comment over several lines folds too.
                    int a = lineOf(m.Index), b = lineOf(m.Index + m.Length - 1);
                    if (b > a) AddFold(folds, a, b);
                    continue;
                }
                string name = m.Groups[2].Value.ToLowerInvariant();
                if (m.Groups[1].Value == "/")
                {
                    for (int k = stack.Count - 1; k >= 0; k--)
                    {
                        if (stack[k].Key != name) continue;
                        int open = stack[k].Value, close = lineOf(m.Index);
                        if (close > open) AddFold(folds, open, close);
                        stack.RemoveRange(k, stack.Count - k);
                        break;
                    }
                }
                else if (m.Groups[3].Value != "/" && !VoidTags.Contains(name))
                {
                    stack.Add(new KeyValuePair<string, int>(name, lineOf(m.Index)));
                }
            }
            return folds;
        }

        private static void AddFold(Dictionary<int, int> folds, int start, int end)
        {
            int old;
            if (!folds.TryGetValue(start, out old) || old < end) folds[start] = end;
        }

        internal bool IsExpanded(int line) { return !_collapsed.ContainsKey(line); }

        /// <summary>Folds or unfolds the block that starts on the given line of the whole text.</summary>
        internal void ToggleFold(int line)
        {
            int end;
            if (!FoldMap.TryGetValue(line, out end)) return;
            if (_full == null) _full = base.Text;
            if (_collapsed.ContainsKey(line)) _collapsed.Remove(line);
            else _collapsed[line] = end;
            // Fold All toggles line after line: the view is redrawn once, after the last.
            if (_renderPending) return;
            _renderPending = true;
            // Once the window exists, the folded view appears only after queued messages run.
            // Until then, the displayed text still shows the previous view, whereas Scintilla
            // folds at once.
            if (IsHandleCreated) BeginInvoke((MethodInvoker)RenderPending);
            else RenderPending();
        }

        private void RenderPending()
        {
            if (!_renderPending) return;
            _renderPending = false;
            RenderFolds();
        }

        internal void UnfoldAll()
        {
            if (_full == null) return;
            _collapsed.Clear();
            _renderPending = false;
            RenderFolds();
        }

        /// <summary>
        /// Scintilla hides folded lines and keeps the document editable. This stub replaces the
        /// displayed text with the header lines plus FoldMarker and makes it read-only until every
        /// block is unfolded.
        /// </summary>
        private void RenderFolds()
        {
            string full = _full;
            if (_collapsed.Count == 0)
            {
                _full = null;
                ReadOnly = false;
                SetTextInternal(full, 0);
                return;
            }
            // A folded view shows the header line of each outer folded block; editing waits until
            // every block is unfolded again.
            string[] lines = SplitLines(full);
            var sb = new StringBuilder();
            for (int i = 0; i < lines.Length; i++)
            {
                int end;
                if (_collapsed.TryGetValue(i, out end))
                {
                    sb.Append(lines[i].TrimEnd('\r')).Append(FoldMarker);
                    i = end;
                    if (i < lines.Length - 1) sb.Append(lines[i].EndsWith("\r") ? "\r\n" : "\n");
                    continue;
                }
                sb.Append(lines[i]);
                if (i < lines.Length - 1) sb.Append('\n');
            }
            ReadOnly = true;
            SetTextInternal(sb.ToString(), 0);
            _full = full;
        }
        #endregion
    }

    public class UndoRedo
    {
        private readonly Scintilla _owner;
        private readonly Stack<KeyValuePair<string, int>> _undo = new Stack<KeyValuePair<string, int>>();
        private readonly Stack<KeyValuePair<string, int>> _redo = new Stack<KeyValuePair<string, int>>();
        private KeyValuePair<string, int> _current = new KeyValuePair<string, int>(string.Empty, 0);
        private bool _typing;
        private int _typedAt;

        internal UndoRedo(Scintilla owner) { _owner = owner; }

        public bool CanUndo { get { return _undo.Count > 0; } }
        public bool CanRedo { get { return _redo.Count > 0; } }

        internal void Reset()
        {
            _typing = false;
            _undo.Clear();
            _redo.Clear();
            Snapshot();
        }

        internal void Snapshot() { _current = new KeyValuePair<string, int>(_owner.Text, _owner.SelectionStart); }

        internal void Record()
        {
            _typing = false;
            _undo.Push(_current);
            _redo.Clear();
        }

        // The user typed, cut, pasted or deleted: the state before is kept. Characters typed one
        // after another make one step.
        internal void Changed()
        {
            string before = _current.Key, text = _owner.Text;
            int at = 0;
            while (at < before.Length && at < text.Length && before[at] == text[at]) at++;
            bool typed = text.Length == before.Length + 1
                && string.CompareOrdinal(text, at + 1, before, at, before.Length - at) == 0;
            if (!(typed && _typing && at == _typedAt + 1)) Record();
            _typing = typed;
            _typedAt = at;
            Snapshot();
        }

        internal void CaretMoved(int pos)
        {
            if (pos != _typedAt && pos != _typedAt + 1) _typing = false;
        }

        public void Undo()
        {
            // Undo does nothing while any block is folded, because the folded view is read-only.
            // Scintilla undoes in a folded document too.
            if (_undo.Count == 0 || _owner.ReadOnly) return;
            _typing = false;
            _redo.Push(_current);
            _current = _undo.Pop();
            _owner.ApplyEdit(_current.Key, _current.Value, false);
        }

        public void Redo()
        {
            // Redo is likewise refused while a fold is shown, unlike in Scintilla.
            if (_redo.Count == 0 || _owner.ReadOnly) return;
            _typing = false;
            _undo.Push(_current);
            _current = _redo.Pop();
            _owner.ApplyEdit(_current.Key, _current.Value, false);
        }
    }

    public class Selection
    {
        private readonly Scintilla _owner;
        internal Selection(Scintilla owner) { _owner = owner; }

        public int Length { get { return _owner.SelectionLength; } }

        public string Text
        {
            get { return _owner.SelectedText; }
            set { if (!_owner.ReadOnly) _owner.SelectedText = value ?? string.Empty; }
        }

        public void SelectAll()
        {
            _owner.SelectAll();
            _owner.CheckSelection(false);
        }
    }

    public class LineWrap
    {
        private readonly Scintilla _owner;
        internal LineWrap(Scintilla owner) { _owner = owner; }

        public WrapMode Mode
        {
            get { return _owner.WordWrap ? WrapMode.Word : WrapMode.None; }
            set
            {
                _owner.WordWrap = value == WrapMode.Word;
                _owner.ScrollBars = _owner.WordWrap ? ScrollBars.Vertical : ScrollBars.Both;
            }
        }
    }

    /// <summary>Caret positions the user moved away from, to go back and forward over.</summary>
    public class DocumentNavigation
    {
        private readonly Scintilla _owner;
        private readonly Stack<int> _back = new Stack<int>();
        private readonly Stack<int> _forward = new Stack<int>();
        private int _current;
        private bool _navigating;

        internal DocumentNavigation(Scintilla owner) { _owner = owner; }

        public bool CanNavigateBackward { get { return _back.Count > 0; } }
        public bool CanNavigateForward { get { return _forward.Count > 0; } }

        internal void Reset()
        {
            _back.Clear();
            _forward.Clear();
            _current = 0;
        }

        // A move to another line is a new place in the history.
        internal void CaretMoved(int pos)
        {
            if (_navigating) return;
            string text = _owner.Text;
            if (LineOf(text, pos) == LineOf(text, _current)) { _current = pos; return; }
            _back.Push(_current);
            _forward.Clear();
            _current = pos;
        }

        private static int LineOf(string text, int pos)
        {
            int n = 0;
            for (int i = 0; i < pos && i < text.Length; i++) if (text[i] == '\n') n++;
            return n;
        }

        public void NavigateBackward()
        {
            if (_back.Count == 0) return;
            _forward.Push(_current);
            Go(_back.Pop());
        }

        public void NavigateForward()
        {
            if (_forward.Count == 0) return;
            _back.Push(_current);
            Go(_forward.Pop());
        }

        private void Go(int pos)
        {
            _current = Math.Min(pos, _owner.TextLength);
            _navigating = true;
            try { _owner.SelectAndReport(_current, 0, false); }
            finally { _navigating = false; }
        }
    }

    public class NativeInterface
    {
        private readonly Scintilla _owner;
        internal NativeInterface(Scintilla owner) { _owner = owner; }

        /// <summary>Styles the text from start to end (-1: to the end); here it finds the fold points anew.</summary>
        public void Colourise(int start, int end) { _owner.RefreshFolds(); }

        public void ToggleFold(int line) { _owner.ToggleFold(line); }
    }

    public class Line
    {
        private readonly Scintilla _owner;
        internal Line(Scintilla owner, int number) { _owner = owner; Number = number; }

        public int Number { get; private set; }
        public bool IsFoldPoint { get { return _owner.FoldMap.ContainsKey(Number); } }
        public bool FoldExpanded { get { return _owner.IsExpanded(Number); } }
    }

    public class LineCollection : IEnumerable<Line>
    {
        private readonly Scintilla _owner;
        internal LineCollection(Scintilla owner) { _owner = owner; }

        public IEnumerator<Line> GetEnumerator()
        {
            int count = Scintilla.SplitLines(_owner.Text).Length;
            for (int i = 0; i < count; i++) yield return new Line(_owner, i);
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class ConfigurationManager
    {
        /// <summary>The lexer's language; no colouring is done here.</summary>
        public string Language { get; set; }
    }

    public class Margin
    {
        /// <summary>
        /// Only stored: a TextBox has no margins, so no width is ever drawn, unlike Scintilla's
        /// line-number and fold margins.
        /// </summary>
        public int Width { get; set; }
    }

    public class MarginCollection
    {
        private readonly Margin _m0 = new Margin(), _m2 = new Margin();
        public Margin Margin0 { get { return _m0; } }
        public Margin Margin2 { get { return _m2; } }
    }

    public class Style
    {
        private readonly Scintilla _owner;
        private readonly bool _isDefault;
        private string _fontName;
        internal Style(Scintilla owner, bool isDefault) { _owner = owner; _isDefault = isDefault; }

        /// <summary>
        /// Only the Default style acts, replacing the whole control's font while keeping its size.
        /// The other styles just store the name, whereas Scintilla gives each style its own font.
        /// </summary>
        public string FontName
        {
            get { return _fontName; }
            set
            {
                _fontName = value;
                if (_isDefault && !string.IsNullOrEmpty(value))
                    _owner.Font = new Font(value, _owner.Font.Size);
            }
        }
    }

    public class StyleCollection
    {
        internal StyleCollection(Scintilla owner)
        {
            Default = new Style(owner, true);
            BraceBad = new Style(owner, false);
            BraceLight = new Style(owner, false);
            ControlChar = new Style(owner, false);
            IndentGuide = new Style(owner, false);
            LastPredefined = new Style(owner, false);
            LineNumber = new Style(owner, false);
            Max = new Style(owner, false);
        }

        public Style BraceBad { get; private set; }
        public Style BraceLight { get; private set; }
        public Style ControlChar { get; private set; }
        public Style Default { get; private set; }
        public Style IndentGuide { get; private set; }
        public Style LastPredefined { get; private set; }
        public Style LineNumber { get; private set; }
        public Style Max { get; private set; }
    }
}
