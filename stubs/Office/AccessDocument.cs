// Stand-in for Microsoft Access forms and reports: an open form or report built from its
// definition, with its sections and controls; in form view or print preview it has a window (an
// MDI child of the host), whose handle, size and pixels are those of a real window. HelpFile and
// HelpContextId (like any change) go back into the definition when it is closed with acSaveYes.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Interop.Access
{
    public abstract class AccessDocument
    {
        internal readonly Application App;
        internal readonly DefinitionNode Def;
        internal readonly string DefFile;
        internal readonly List<Section> SectionList = new List<Section>();
        internal readonly List<Control> AllControls = new List<Control>();
        internal OfficeHost.AccessWindow Window;
        internal System.Windows.Forms.Control Holder;
        private readonly object _parent;

        internal AccessDocument(Application app, string name, string defFile, int view, object parent)
        {
            App = app;
            Name = name;
            DefFile = defFile;
            Def = DefinitionNode.Load(defFile);
            CurrentView = view;
            _parent = parent;
            int sectionNumber = 5;
            foreach (DefinitionNode node in Def.Children)
            {
                int index = SectionIndex(node.Kind);
                if (index < -1) continue;
                var section = new Section(this, node, index >= 0 ? index : sectionNumber++);
                SectionList.Add(section);
                foreach (DefinitionNode child in node.Children) Control.Build(this, section, this, child);
            }
        }

        internal abstract AcObjectType ObjectType { get; }

        private static int SectionIndex(string kind)
        {
            switch (kind)
            {
                case "Section": return 0;
                case "FormHeader": case "ReportHeader": return 1;
                case "FormFooter": case "ReportFooter": return 2;
                case "PageHeader": return 3;
                case "PageFooter": return 4;
                case "BreakHeader": case "BreakFooter": return -1;
                default: return -2;
            }
        }

        public Application Application { get { return App; } }
        public string Name { get; private set; }
        public string Caption { get { return Def.Text("Caption"); } set { Def.SetText("Caption", value); if (Window != null) Window.Text = value; } }
        public int CurrentView { get; internal set; }
        public int DefaultView { get { return Def.Int("DefaultView"); } }
        /// <summary>0 none, 1 thin, 2 sizable (the default), 3 dialog.</summary>
        public int BorderStyle { get { return Def.Int("BorderStyle", 2); } }
        public bool RecordSelectors { get { return ObjectType == AcObjectType.acForm && Def.Bool("RecordSelectors", true); } }
        /// <summary>The width of the object in twips.</summary>
        public int Width { get { return Def.Int("Width"); } }
        /// <summary>
        /// Read-only here and false whenever no window is open; in Access, Visible can also be set
        /// to show or hide the object.
        /// </summary>
        public bool Visible { get { return Window != null && Window.Visible; } }
        public string HelpFile { get { return Def.Text("HelpFile"); } set { Def.SetText("HelpFile", value); } }
        public int HelpContextId { get { return Def.Int("HelpContextId"); } set { Def.Set("HelpContextId", value.ToString()); } }
        public Controls Controls { get { return new Controls(AllControls); } }
        public Properties Properties { get { return new Properties(this, Def); } }

        /// <summary>A subform's form has the subform control as its parent; a form or report
        /// opened on its own has none (Access raises an error).</summary>
        public object Parent
        {
            get
            {
                if (_parent == null) throw new InvalidOperationException("The expression you entered has an invalid reference to the Parent property.");
                return _parent;
            }
        }

        public Section Section(object Index)
        {
            foreach (var s in SectionList)
                if (Index is string ? string.Equals(s.Name, (string)Index, StringComparison.OrdinalIgnoreCase) : s.Index == Convert.ToInt32(Index))
                    return s;
            throw new ArgumentException("The section number you entered is invalid.");
        }

        /// <summary>The handle of the window showing the object, 0 when it has none (hidden or in
        /// design view).</summary>
        public int Hwnd { get { return Holder != null ? Holder.Handle.ToInt32() : 0; } }
        /// <summary>
        /// Converts the window's pixel size to twips at a fixed 15 per pixel, which agrees with
        /// Access only at 96 dpi; with no window it falls back to the definition's width and the
        /// summed section heights.
        /// </summary>
        public int WindowWidth { get { return Window != null ? Window.Width * 15 : Width; } }
        public int WindowHeight { get { return Window != null ? Window.Height * 15 : SectionList.Sum(s => s.Height); } }

        public void SetFocus()
        {
            if (Window != null) Window.Activate();
        }

        internal void ShowWindow()
        {
            if (Window == null && CurrentView != 0)
            {
                Window = new OfficeHost.AccessWindow(this);
                Holder = Window.Holder;
                App.MainWindow.ShowChild(Window);
            }
            if (Window != null) Window.Activate();
            System.Windows.Forms.Application.DoEvents();
        }

        internal void Close(AcCloseSave save)
        {
            if (save == AcCloseSave.acSaveYes) Def.Save(DefFile);
            App.Open.Remove(this);
            if (Window != null)
            {
                var w = Window;
                Window = null;
                Holder = null;
                w.Close();
                w.Dispose();
            }
        }
    }

    public abstract class Form : AccessDocument
    {
        internal Form(Application app, string name, string defFile, int view, object parent) : base(app, name, defFile, view, parent) { }
        internal override AcObjectType ObjectType { get { return AcObjectType.acForm; } }
    }

    public sealed class FormClass : Form
    {
        internal FormClass(Application app, string name, string defFile, int view, object parent) : base(app, name, defFile, view, parent) { }
    }

    public abstract class Report : AccessDocument
    {
        internal Report(Application app, string name, string defFile, int view, object parent) : base(app, name, defFile, view, parent) { }
        internal override AcObjectType ObjectType { get { return AcObjectType.acReport; } }
    }

    public sealed class ReportClass : Report
    {
        internal ReportClass(Application app, string name, string defFile, int view) : base(app, name, defFile, view, null) { }
        internal ReportClass(Application app, string name, string defFile, int view, object parent) : base(app, name, defFile, view, parent) { }
    }

    public class Section
    {
        internal readonly AccessDocument Owner;
        internal readonly DefinitionNode Def;

        internal Section(AccessDocument owner, DefinitionNode def, int index)
        {
            Owner = owner; Def = def; Index = index;
        }

        internal int Index { get; private set; }
        public string Name { get { return Def.Text("Name", Index == 0 ? "Detail" : Def.Kind); } }
        /// <summary>Height in twips.</summary>
        public int Height { get { return Def.Int("Height"); } set { Def.Set("Height", value.ToString()); } }
        public bool Visible { get { return Def.Bool("Visible", true); } }
        public Controls Controls { get { return new Controls(Owner.AllControls.Where(c => c.SectionObject == this)); } }
        public object Parent { get { return Owner; } }
    }
}
