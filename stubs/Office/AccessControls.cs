// Stand-in for Microsoft Access controls: one class per control type, named as TypeName() gives
// them in Access (Label, TextBox, CommandButton, SubForm, TabControl, Page, OptionGroup ...). A
// control's properties come from its definition; Parent is the form, the page, the option group or
// (for an attached label) the control it labels; a form's Controls holds all of its controls, a
// control's Controls those inside it. Once the object has a window, a control is a real WinForms
// control there, and a tab control's Value turns its pages.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using WF = System.Windows.Forms;

namespace Microsoft.Office.Interop.Access
{
    public class Controls : IEnumerable
    {
        private readonly List<Control> _items;

        internal Controls(IEnumerable<Control> items) { _items = items.ToList(); }

        public int Count { get { return _items.Count; } }

        public Control this[object Index]
        {
            get
            {
                string s = Index as string;
                Control c = s != null ? _items.Find(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                      : _items.ElementAtOrDefault(Convert.ToInt32(Index));
                if (c == null) throw new ArgumentException("Microsoft Access can't find the field '" + s + "' referred to in your expression.");
                return c;
            }
        }

        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class Children : IEnumerable
    {
        private readonly List<Control> _items;
        internal Children(IEnumerable<Control> items) { _items = items.ToList(); }
        public int Count { get { return _items.Count; } }
        public object this[object Index] { get { return new Controls(_items)[Index]; } }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class Control
    {
        internal AccessDocument Document;
        internal Section SectionObject;
        internal DefinitionNode Def;
        internal object ParentObject;
        internal readonly List<Control> Inner = new List<Control>();
        /// <summary>The WinForms control showing this one, once the object has a window.</summary>
        internal WF.Control View;

        /// <summary>Makes the control of a definition node (and the controls inside it) and
        /// records it in the document's list.</summary>
        internal static Control Build(AccessDocument doc, Section section, object parent, DefinitionNode node)
        {
            Control c;
            switch (node.Kind)
            {
                case "Label": c = new Label(); break;
                case "TextBox": c = new TextBox(); break;
                case "CommandButton": c = new CommandButton(); break;
                case "CheckBox": c = new CheckBox(); break;
                case "OptionButton": c = new OptionButton(); break;
                case "ToggleButton": c = new ToggleButton(); break;
                case "OptionGroup": c = new OptionGroup(); break;
                case "ComboBox": c = new ComboBox(); break;
                case "ListBox": c = new ListBox(); break;
                case "Tab": c = new TabControl(); break;
                case "Page": c = new Page(); break;
                case "Rectangle": c = new Rectangle(); break;
                case "Line": c = new Line(); break;
                case "Image": c = new Image(); break;
                case "PageBreak": c = new PageBreak(); break;
                case "Subform":
                    c = DefinitionNode.Unquote(node.Raw("SourceObject") ?? "").StartsWith("Report.", StringComparison.OrdinalIgnoreCase)
                        ? new SubReport() : new SubForm();
                    break;
                default: c = new CustomControl(); break;
            }
            c.Document = doc;
            c.SectionObject = section;
            c.Def = node;
            c.ParentObject = parent;
            doc.AllControls.Add(c);
            foreach (DefinitionNode child in node.Children)
                c.Inner.Add(Build(doc, section, c, child));
            c.Built();
            return c;
        }

        internal virtual void Built() { }

        public string Name { get { return Def.Text("Name"); } set { Def.SetText("Name", value); } }
        public object Parent { get { return ParentObject; } }
        public virtual int Left { get { return Def.Int("Left"); } set { Def.Set("Left", value.ToString()); } }
        public virtual int Top { get { return Def.Int("Top"); } set { Def.Set("Top", value.ToString()); } }
        public virtual int Width { get { return Def.Int("Width"); } set { Def.Set("Width", value.ToString()); } }
        public virtual int Height { get { return Def.Int("Height"); } set { Def.Set("Height", value.ToString()); } }
        public bool Visible { get { return Def.Bool("Visible", true); } set { Def.Set("Visible", value ? "-1" : "0"); if (View != null) View.Visible = value; } }
        /// <summary>
        /// Enabled and TabIndex have no setter in this stub, though Access lets code set both.
        /// </summary>
        public bool Enabled { get { return Def.Bool("Enabled", true); } }
        public int TabIndex { get { return Def.Int("TabIndex"); } }
        public string ControlTipText { get { return Def.Text("ControlTipText"); } }
        public string StatusBarText { get { return Def.Text("StatusBarText"); } }
        public int HelpContextId { get { return Def.Int("HelpContextId"); } set { Def.Set("HelpContextId", value.ToString()); } }
        /// <summary>The number of the section the control is in (0 detail, 1 header, 2 footer,
        /// 3 page header, 4 page footer).</summary>
        public int Section { get { return SectionObject.Index; } }
        public int FontSize { get { return Def.Int("FontSize", 8); } }
        public int FontWeight { get { return Def.Int("FontWeight", 400); } }
        public string FontName { get { return Def.Text("FontName", "MS Sans Serif"); } }
        public Controls Controls { get { return new Controls(Descendants()); } }
        public Properties Properties { get { return new Properties(this, Def); } }

        public virtual Form Form { get { throw NotSupported("Form"); } }
        public virtual Report Report { get { throw NotSupported("Report"); } }
        public virtual Children Tabs { get { throw NotSupported("Tabs"); } }
        public virtual string Subform { get { throw NotSupported("Subform"); } }

        public void SetFocus()
        {
            if (View == null) throw new InvalidOperationException("Microsoft Access can't move the focus to the control " + Name + ".");
            WF.Form f = View.FindForm();
            if (f != null) f.Activate();
            View.Focus();
        }

        internal IEnumerable<Control> Descendants()
        {
            foreach (Control c in Inner)
            {
                yield return c;
                foreach (Control d in c.Descendants()) yield return d;
            }
        }

        private Exception NotSupported(string member)
        {
            return new MissingMemberException(GetType().Name, member);
        }
    }

    public class Label : Control
    {
        public string Caption { get { return Def.Text("Caption"); } set { Def.SetText("Caption", value); if (View != null) View.Text = value; } }
    }

    public class TextBox : Control
    {
        /// <summary>
        /// With no window, Value gives the DefaultValue text and setting it does nothing; in
        /// Access, a text box's Value is its current data, or Null when it is empty.
        /// </summary>
        public object Value { get { return View != null ? View.Text : Def.Text("DefaultValue"); } set { if (View != null) View.Text = Convert.ToString(value); } }
    }

    public class CommandButton : Control
    {
        public string Caption { get { return Def.Text("Caption"); } set { Def.SetText("Caption", value); if (View != null) View.Text = value; } }
    }

    public class ToggleButton : Control
    {
        public string Caption { get { return Def.Text("Caption"); } }
        /// <summary>
        /// A plain stored value with no effect on the window, unlike Access, where Value reflects
        /// and sets whether the button is pressed.
        /// </summary>
        public object Value { get; set; }
    }

    public class CheckBox : Control
    {
        /// <summary>
        /// Read-only and a bool here, false while there is no window, while Access lets code set it
        /// and gives True, False or Null.
        /// </summary>
        public object Value { get { var b = View as WF.CheckBox; return b != null && b.Checked; } }
    }

    public class OptionButton : Control { }

    public class OptionGroup : Control
    {
        /// <summary>
        /// Only stored: setting it selects no button in the window, as it would in Access.
        /// </summary>
        public object Value { get; set; }
    }

    public class ComboBox : Control
    {
        /// <summary>
        /// Read-only in this stub, giving the shown text and null with no window, not the bound
        /// column's value that Access gives.
        /// </summary>
        public object Value { get { return View != null ? View.Text : null; } }
    }

    /// <summary>
    /// ListBox has no Value in this stub, though Access gives a list box one.
    /// </summary>
    public class ListBox : Control { }

    public class Rectangle : Control { }
    public class Line : Control { }
    public class Image : Control { }
    public class PageBreak : Control { }
    public class CustomControl : Control { }

    public class SubForm : Control
    {
        private AccessDocument _inner;

        /// <summary>The name of the form shown, as Access gives it (no "Form." prefix);
        /// tables and queries keep theirs ("Table.X").</summary>
        public string SourceObject
        {
            get
            {
                // SourceObject has no setter in this stub, while Access lets code set it to load
                // another form into the control.
                string s = Def.Text("SourceObject");
                if (s.StartsWith("Form.", StringComparison.OrdinalIgnoreCase) || s.StartsWith("Report.", StringComparison.OrdinalIgnoreCase))
                    s = s.Substring(s.IndexOf('.') + 1);
                return s;
            }
        }

        internal AccessDocument Inner2
        {
            get
            {
                if (_inner == null && SourceObject.Length > 0 && !SourceObject.Contains("."))
                {
                    bool report = this is SubReport;
                    var type = report ? AcObjectType.acReport : AcObjectType.acForm;
                    string file = Document.App.DefinitionFile(type, SourceObject);
                    _inner = report ? (AccessDocument)new ReportClass(Document.App, SourceObject, file, Document.CurrentView, this)
                                    : new FormClass(Document.App, SourceObject, file, Document.CurrentView == 0 ? 0 : 1, this);
                }
                return _inner;
            }
        }

        public override Form Form
        {
            get
            {
                var f = Inner2 as Form;
                if (f == null) throw new InvalidOperationException("The expression you entered refers to an object that is closed or doesn't exist.");
                return f;
            }
        }
    }

    public class SubReport : SubForm
    {
        public override Report Report
        {
            get
            {
                var r = Inner2 as Report;
                if (r == null) throw new InvalidOperationException("The expression you entered refers to an object that is closed or doesn't exist.");
                return r;
            }
        }
    }

    public class TabControl : Control
    {
        private int _value;

        public Pages Pages { get { return new Pages(Inner.OfType<Page>()); } }
        public int TabFixedHeight { get { return Def.Int("TabFixedHeight"); } }
        public int TabFixedWidth { get { return Def.Int("TabFixedWidth"); } }

        /// <summary>The index of the page in front; setting it turns the pages in the window.</summary>
        public object Value
        {
            get { var t = View as WF.TabControl; return t != null ? t.SelectedIndex : _value; }
            set
            {
                int i = Convert.ToInt32(value);
                if (i < 0 || i >= Pages.Count) throw new ArgumentException("The value you entered isn't valid for this field.");
                _value = i;
                var t = View as WF.TabControl;
                if (t != null) { t.SelectedIndex = i; t.Update(); }
            }
        }
    }

    public class Page : Control
    {
        public string Caption { get { return Def.Text("Caption"); } }

        /// <summary>The page area: from the definition, else where the tab control shows it.</summary>
        public override int Left { get { return Def.Has("Left") ? Def.Int("Left") : Area().X; } }
        public override int Top { get { return Def.Has("Top") ? Def.Int("Top") : Area().Y; } }
        public override int Width { get { return Def.Has("Width") ? Def.Int("Width") : Area().Width; } }
        public override int Height { get { return Def.Has("Height") ? Def.Int("Height") : Area().Height; } }

        private System.Drawing.Rectangle Area()
        {
            var tab = (TabControl)ParentObject;
            var t = tab.View as WF.TabControl;
            if (t == null) return new System.Drawing.Rectangle(tab.Left, tab.Top, tab.Width, tab.Height);
            var r = t.DisplayRectangle;
            // Pixels become twips at a fixed 15 per pixel, the 96 dpi ratio, whatever the screen's
            // real resolution.
            return new System.Drawing.Rectangle(tab.Left + r.X * 15, tab.Top + r.Y * 15, r.Width * 15, r.Height * 15);
        }
    }

    public class Pages : IEnumerable
    {
        private readonly List<Page> _items;
        internal Pages(IEnumerable<Page> items) { _items = items.ToList(); }
        public int Count { get { return _items.Count; } }
        public Page this[object Index]
        {
            get
            {
                string s = Index as string;
                Page p = s != null ? _items.Find(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                   : _items.ElementAtOrDefault(Convert.ToInt32(Index));
                if (p == null) throw new ArgumentException("The object you referenced in the Visual Basic procedure as a page doesn't exist.");
                return p;
            }
        }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class AccessProperty
    {
        private readonly Func<object> _get;
        private readonly Action<object> _set;
        internal AccessProperty(string name, Func<object> get, Action<object> set) { Name = name; _get = get; _set = set; }
        public string Name { get; private set; }
        public object Value
        {
            get { return _get(); }
            set { if (_set == null) throw new InvalidOperationException("The property '" + Name + "' is read-only."); _set(value); }
        }
    }

    /// <summary>An object's properties by name: its members first, then what its definition
    /// holds; any other name raises an error, as in Access.</summary>
    public class Properties : IEnumerable
    {
        private static readonly string[] NotProperties = { "Properties", "Controls", "Parent", "Application", "Pages", "Form", "Report", "Tabs", "Subform" };
        private readonly object _owner;
        private readonly DefinitionNode _def;

        internal Properties(object owner, DefinitionNode def) { _owner = owner; _def = def; }

        /// <summary>
        /// Count and the enumerator cover only the properties the definition holds, while Access
        /// lists every property of the object; the indexer here also finds members.
        /// </summary>
        public int Count { get { return _def.Props.Count; } }

        public AccessProperty this[object Index]
        {
            get
            {
                string name = Index as string ?? _def.Props[Convert.ToInt32(Index)].Key;
                PropertyInfo pi = NotProperties.Contains(name, StringComparer.OrdinalIgnoreCase) ? null
                    : _owner.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (pi != null && pi.GetIndexParameters().Length == 0)
                    return new AccessProperty(pi.Name, () => pi.GetValue(_owner, null),
                                              pi.CanWrite ? (Action<object>)(v => pi.SetValue(_owner, Convert.ChangeType(v, pi.PropertyType), null)) : null);
                if (_def.Has(name))
                    return new AccessProperty(name, () => Typed(_def.Raw(name)), v => _def.Set(name, v is string ? "\"" + ((string)v).Replace("\"", "\"\"") + "\"" : Convert.ToString(v)));
                throw new ArgumentException("Property not found: " + name);
            }
        }

        private static object Typed(string raw)
        {
            int i;
            string text = DefinitionNode.Unquote(raw);
            // A Yes/No setting stored as -1 or 0 comes back as an integer in this stub, where
            // Access gives a Boolean.
            if (!raw.StartsWith("\"") && int.TryParse(text, out i)) return i;
            return text;
        }

        public IEnumerator GetEnumerator()
        {
            return _def.Props.Select(p => this[p.Key]).ToList().GetEnumerator();
        }
    }
}
