// Stand-in for Microsoft.Office.Core (the Office shared type library): COM add-in objects and the
// command bars, which here are the menus of the host's main window. A command bar is the menu
// strip ("Menu Bar") or one of its top-level menus by caption ("Tools"); its controls are menu
// items, and a command bar button raises Click when its menu item is clicked.
using System;
using System.Collections;
using System.Collections.Generic;
using WF = System.Windows.Forms;

namespace Microsoft.Office.Core
{
    public enum MsoControlType
    {
        msoControlCustom = 0,
        msoControlButton = 1,
        msoControlEdit = 2,
        msoControlDropdown = 3,
        msoControlComboBox = 4,
        msoControlPopup = 10
    }

    public enum MsoButtonStyle
    {
        msoButtonAutomatic = 0,
        msoButtonIcon = 1,
        msoButtonCaption = 2,
        msoButtonIconAndCaption = 3
    }

    public class COMAddIn
    {
        public string Description { get; set; }
        public string ProgId { get; internal set; }
        public string Guid { get; internal set; }
        public bool Connect { get; set; }
        /// <summary>What the add-in exposes to COM callers.</summary>
        public object Object { get; set; }

        public COMAddIn(string progId)
        {
            ProgId = progId;
            Description = progId;
        }
    }

    public class CommandBars : IEnumerable
    {
        private readonly WF.MenuStrip _menu;

        public CommandBars(WF.MenuStrip menu) { _menu = menu; }

        /// <summary>
        /// Counts the menu bar plus every top-level item of the strip, separators included, though
        /// the enumerator yields only the menus. Office's CommandBars also holds its toolbars and
        /// shortcut menus.
        /// </summary>
        public int Count { get { return _menu.Items.Count + 1; } }

        /// <summary>"Menu Bar" is the menu strip itself; any other name is a top-level menu whose
        /// caption (without the access key) fits.</summary>
        public CommandBar this[object Index]
        {
            get
            {
                // An integer index becomes its digits and is looked up as a caption, so it fails
                // unless a menu bears that caption. Office's CommandBars also takes a 1-based
                // number.
                string name = Convert.ToString(Index);
                if (string.Equals(name, "Menu Bar", StringComparison.OrdinalIgnoreCase)) return new CommandBar(name, _menu.Items, null);
                foreach (WF.ToolStripItem item in _menu.Items)
                {
                    var menu = item as WF.ToolStripMenuItem;
                    if (menu != null && string.Equals(menu.Text.Replace("&", ""), name, StringComparison.OrdinalIgnoreCase))
                        return new CommandBar(name, menu.DropDownItems, menu);
                }
                throw new ArgumentException("Invalid command bar: " + name);
            }
        }

        public IEnumerator GetEnumerator()
        {
            var bars = new List<CommandBar> { this["Menu Bar"] };
            foreach (WF.ToolStripItem item in _menu.Items)
                if (item is WF.ToolStripMenuItem) bars.Add(this[item.Text.Replace("&", "")]);
            return bars.GetEnumerator();
        }
    }

    public class CommandBar
    {
        internal CommandBar(string name, WF.ToolStripItemCollection items, WF.ToolStripMenuItem owner)
        {
            Name = name;
            Controls = new CommandBarControls(items);
        }

        public string Name { get; private set; }
        public CommandBarControls Controls { get; private set; }
    }

    public class CommandBarControls : IEnumerable
    {
        private readonly WF.ToolStripItemCollection _items;

        internal CommandBarControls(WF.ToolStripItemCollection items) { _items = items; }

        public int Count { get { return Wrap().Count; } }

        public CommandBarControl this[object Index]
        {
            get
            {
                var all = Wrap();
                string s = Index as string;
                CommandBarControl c = s != null ? all.Find(x => string.Equals(x.Caption.Replace("&", ""), s.Replace("&", ""), StringComparison.OrdinalIgnoreCase))
                                                : all[Convert.ToInt32(Index) - 1];
                if (c == null) throw new ArgumentException("Invalid control: " + s);
                return c;
            }
        }

        /// <summary>Adds a menu item (a button) or a submenu (a popup) at the end or before the
        /// given 1-based position. Temporary controls are not kept: the host's menus are never
        /// saved.</summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            // Unlike Office, where Id brings in that built-in command, Id is only kept as the
            // item's Tag, and Parameter and Temporary are ignored. Edit, drop-down and combo box
            // types come back as plain buttons. A popup comes back as a CommandBarControl, not a
            // CommandBarComboBox or CommandBarPopup.
            var kind = Type is MsoControlType ? (MsoControlType)Type : MsoControlType.msoControlButton;
            var item = new WF.ToolStripMenuItem();
            int at = _items.Count;
            if (Before != null && !(Before is System.Reflection.Missing)) at = Math.Min(_items.Count, Math.Max(0, Convert.ToInt32(Before) - 1));
            _items.Insert(at, item);
            if (Id is int) item.Tag = (int)Id;
            return kind == MsoControlType.msoControlPopup ? new CommandBarControl(item) : CommandBarButton.For(item);
        }

        private List<CommandBarControl> Wrap()
        {
            var list = new List<CommandBarControl>();
            foreach (WF.ToolStripItem item in _items)
            {
                var menu = item as WF.ToolStripMenuItem;
                if (menu == null) continue;
                list.Add(menu.DropDownItems.Count > 0 || menu.OwnerItem == null && menu.Owner is WF.MenuStrip
                    ? new CommandBarControl(menu) : (CommandBarControl)CommandBarButton.For(menu));
            }
            return list;
        }

        public IEnumerator GetEnumerator() { return Wrap().GetEnumerator(); }
    }

    public class CommandBarControl
    {
        internal readonly WF.ToolStripMenuItem Item;

        internal CommandBarControl(WF.ToolStripMenuItem item) { Item = item; }

        public string Caption { get { return Item.Text; } set { Item.Text = value; } }
        public bool Visible { get { return Item.Available; } set { Item.Available = value; } }
        public bool Enabled { get { return Item.Enabled; } set { Item.Enabled = value; } }
        /// <summary>
        /// Held by the wrapper alone, unlike Office, which keeps Tag on the control itself. A popup
        /// gets a fresh wrapper on each lookup through Controls, so a Tag set on it is gone on the
        /// next lookup; a button keeps its Tag through the cache below.
        /// </summary>
        public string Tag { get; set; }
        /// <summary>The built-in id of a host menu (the menu's Tag), else 1 for a custom control.</summary>
        public int Id { get { return Item.Tag is int ? (int)Item.Tag : 1; } }

        /// <summary>A separator line before the control.</summary>
        public bool BeginGroup
        {
            get
            {
                var items = Owner();
                int i = items == null ? -1 : items.IndexOf(Item);
                return i > 0 && items[i - 1] is WF.ToolStripSeparator;
            }
            set
            {
                var items = Owner();
                if (items == null || value == BeginGroup) return;
                int i = items.IndexOf(Item);
                if (value) { if (i > 0) items.Insert(i, new WF.ToolStripSeparator()); }
                else items.RemoveAt(i - 1);
            }
        }

        public CommandBarControls Controls { get { return new CommandBarControls(Item.DropDownItems); } }

        public void Delete(object Temporary = null)
        {
            var items = Owner();
            if (items != null) items.Remove(Item);
        }

        private WF.ToolStripItemCollection Owner()
        {
            var parent = Item.OwnerItem as WF.ToolStripMenuItem;
            if (parent != null) return parent.DropDownItems;
            return Item.Owner != null ? Item.Owner.Items : null;
        }
    }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public class CommandBarButton : CommandBarControl
    {
        /// <summary>
        /// Keeps every button wrapper for the life of the process, so a Click handler goes on
        /// firing after the add-in drops its reference. In Office, the add-in must keep its
        /// CommandBarButton referenced for Click to go on firing.
        /// </summary>
        private static readonly Dictionary<WF.ToolStripMenuItem, CommandBarButton> _buttons = new Dictionary<WF.ToolStripMenuItem, CommandBarButton>();

        internal static CommandBarButton For(WF.ToolStripMenuItem item)
        {
            CommandBarButton b;
            if (!_buttons.TryGetValue(item, out b)) { b = new CommandBarButton(item); _buttons[item] = b; }
            return b;
        }

        private CommandBarButton(WF.ToolStripMenuItem item) : base(item)
        {
            item.Click += (s, e) => Execute();
            Style = MsoButtonStyle.msoButtonAutomatic;
        }

        /// <summary>
        /// Style, Picture and Mask are only stored here, and the menu item shows its caption alone.
        /// In Office these set how the button looks.
        /// </summary>
        public MsoButtonStyle Style { get; set; }
        /// <summary>msoButtonDown (-1) when the menu item is checked, else msoButtonUp (0).</summary>
        public int State { get { return Item.Checked ? -1 : 0; } set { Item.Checked = value != 0; } }
        public stdole.IPictureDisp Picture { get; set; }
        public stdole.IPictureDisp Mask { get; set; }

        public event _CommandBarButtonEvents_ClickEventHandler Click;

        /// <summary>Runs the button as a click on it does.</summary>
        public void Execute()
        {
            bool cancel = false;
            var handler = Click;
            if (handler != null) handler(this, ref cancel);
        }
    }
}
