// Stand-in for the windows Microsoft Access shows a form or report in: an MDI child whose client
// area holds the record selector and the sections, stacked, with every control laid out from its
// definition (twips; 15 to a pixel at 96 dpi) as a WinForms control. A report shows in a print
// preview page (a child window of class "OPrtPrevPage"), each section under its section bar. A
// subform control shows its form in the same way inside its own area.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Access = Microsoft.Office.Interop.Access;

namespace OfficeHost
{
    internal sealed class AccessWindow : Form
    {
        private readonly Access.AccessDocument _doc;

        /// <summary>The window whose handle is the object's Hwnd.</summary>
        public readonly Control Holder;

        public AccessWindow(Access.AccessDocument doc)
        {
            _doc = doc;
            Text = doc.Caption.Length > 0 ? doc.Caption : doc.Name;
            MaximizeBox = true;
            switch (doc.BorderStyle)
            {
                case 0: FormBorderStyle = FormBorderStyle.None; break;
                case 1: FormBorderStyle = FormBorderStyle.FixedSingle; break;
                case 3: FormBorderStyle = FormBorderStyle.FixedDialog; break;
                default: FormBorderStyle = FormBorderStyle.Sizable; break;
            }
            Control surface = this;
            if (doc is Access.Report)
            {
                surface = new OPrtPrevPage { Dock = DockStyle.Fill, BackColor = Color.White };
                Controls.Add(surface);
            }
            Size size = LayOut(doc, surface);
            ClientSize = size;
            Holder = this;
            FormClosed += (s, e) => { if (_doc.Window == this) _doc.Close(Access.AcCloseSave.acSaveNo); };
        }

        /// <summary>Lays out an object's record selector and sections in a container and returns the
        /// size they take, in pixels.</summary>
        internal static Size LayOut(Access.AccessDocument doc, Control container)
        {
            bool bars = doc.CurrentView != 1 && doc.CurrentView != 2;   // print preview: section bars
            int barHeight = SystemInformation.HorizontalScrollBarHeight + 1;
            int selector = doc.RecordSelectors && doc.CurrentView == 1 ? SystemInformation.VerticalScrollBarWidth : 0;
            int width = Px(doc.Width);
            int y = 0;
            foreach (int index in new[] { 1, 3, 0, 4, 2 }.Concat(Enumerable.Range(5, 20)))
            {
                Access.Section section = doc.SectionList.FirstOrDefault(s => s.Index == index);
                if (section == null || !section.Visible) continue;
                if (bars)
                {
                    container.Controls.Add(new Label
                    {
                        Text = section.Name, Location = new Point(0, y), Size = new Size(selector + width, barHeight),
                        BackColor = SystemColors.Control, BorderStyle = BorderStyle.FixedSingle
                    });
                    y += barHeight;
                }
                var panel = new Panel
                {
                    Location = new Point(selector, y), Size = new Size(width, Px(section.Height)),
                    BackColor = doc is Access.Report ? Color.White : SystemColors.Control
                };
                container.Controls.Add(panel);
                foreach (Access.Control c in doc.AllControls.Where(c => c.SectionObject == section && c.ParentObject == doc))
                    PlaceWithLabel(c, panel, Point.Empty);
                y += panel.Height;
            }
            if (selector > 0)
                container.Controls.Add(new Panel { Location = Point.Empty, Size = new Size(selector, y), BackColor = SystemColors.ControlDark, BorderStyle = BorderStyle.Fixed3D });
            return new Size(selector + width, y);
        }

        /// <summary>Places a control and, unless it holds controls of its own, its attached label.</summary>
        private static void PlaceWithLabel(Access.Control c, Control container, Point origin)
        {
            Place(c, container, origin);
            if (!(c is Access.TabControl) && !(c is Access.OptionGroup))
                foreach (Access.Control label in c.Inner) Place(label, container, origin);
        }

        private static int Px(int twips) { return (int)Math.Round(twips / 15.0); }

        /// <summary>Puts a control in a container whose client origin lies at origin (pixels,
        /// relative to the section: Access keeps every position relative to the section).</summary>
        private static void Place(Access.Control c, Control container, Point origin)
        {
            if (!c.Visible || c is Access.Page) return;
            Control view = Make(c);
            view.Location = new Point(Px(c.Left) - origin.X, Px(c.Top) - origin.Y);
            view.Size = new Size(Math.Max(1, Px(c.Width)), Math.Max(1, Px(c.Height)));
            container.Controls.Add(view);
            view.BringToFront();
            c.View = view;
            var tab = c as Access.TabControl;
            if (tab != null)
            {
                var t = (TabControl)view;
                foreach (Access.Page p in tab.Pages)
                {
                    var page = new TabPage(p.Caption.Length > 0 ? p.Caption : p.Name);
                    t.TabPages.Add(page);
                    p.View = page;
                }
                Rectangle area = t.DisplayRectangle;
                Point pageOrigin = new Point(view.Left + origin.X + area.X, view.Top + origin.Y + area.Y);
                foreach (Access.Page p in tab.Pages)
                    foreach (Access.Control inner in p.Inner) PlaceWithLabel(inner, p.View, pageOrigin);
            }
            var group = c as Access.OptionGroup;
            if (group != null)
            {
                Point groupOrigin = new Point(view.Left + origin.X, view.Top + origin.Y);
                foreach (Access.Control inner in group.Inner) PlaceWithLabel(inner, view, groupOrigin);
            }
            var sub = c as Access.SubForm;
            if (sub != null && sub.SourceObject.Length > 0 && !sub.SourceObject.Contains("."))
            {
                Access.AccessDocument inner = sub is Access.SubReport ? (Access.AccessDocument)sub.Report : sub.Form;
                LayOut(inner, view);
                inner.Holder = view;
            }
        }

        private static Control Make(Access.Control c)
        {
            string caption = (c is Access.Label) ? ((Access.Label)c).Caption
                           : (c is Access.CommandButton) ? ((Access.CommandButton)c).Caption
                           : (c is Access.ToggleButton) ? ((Access.ToggleButton)c).Caption : string.Empty;
            if (c is Access.Label) return new Label { Text = caption, BackColor = Color.Transparent };
            if (c is Access.TextBox) return new TextBox { Text = ((Access.TextBox)c).Value as string ?? string.Empty };
            if (c is Access.CommandButton) return new Button { Text = caption };
            if (c is Access.ToggleButton) return new CheckBox { Text = caption, Appearance = Appearance.Button };
            if (c is Access.CheckBox) return new CheckBox();
            if (c is Access.OptionButton) return new RadioButton();
            if (c is Access.OptionGroup) return new GroupBox();
            if (c is Access.ComboBox) return new ComboBox();
            if (c is Access.ListBox) return new ListBox { IntegralHeight = false };
            if (c is Access.TabControl) return new TabControl();
            if (c is Access.SubForm) return new Panel { BackColor = SystemColors.ControlLight };
            if (c is Access.Rectangle) return new Panel { BorderStyle = BorderStyle.FixedSingle, BackColor = Color.Transparent };
            if (c is Access.Line) return new Panel { BackColor = Color.Black };
            if (c is Access.Image) return new PictureBox { BorderStyle = BorderStyle.FixedSingle };
            return new Label { Text = c.Name, BorderStyle = BorderStyle.FixedSingle };
        }
    }

    /// <summary>The print preview page of a report window (its window class name).</summary>
    internal sealed class OPrtPrevPage : Panel
    {
    }
}
