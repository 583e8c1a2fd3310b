// Stand-in for Microsoft Access's Application object as an add-in host sees it: the current
// database (a folder holding Forms/<name>.txt and Reports/<name>.txt in the SaveAsText form),
// SaveAsText, DoCmd, the open Forms and Reports, and the command bars of the main window.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Access
{
    public enum AcObjectType { acDefault = -1, acTable = 0, acQuery = 1, acForm = 2, acReport = 3, acMacro = 4, acModule = 5 }
    public enum AcCloseSave { acSavePrompt = 0, acSaveYes = 1, acSaveNo = 2 }
    public enum AcWindowMode { acWindowNormal = 0, acHidden = 1, acIcon = 2, acDialog = 3 }
    public enum AcFormOpenDataMode { acFormPropertySettings = -1, acFormAdd = 0, acFormEdit = 1, acFormReadOnly = 2 }
    public enum AcFormView { acNormal = 0, acDesign = 1, acPreview = 2, acFormDS = 3, acFormPivotTable = 4, acFormPivotChart = 5, acLayout = 6 }
    public enum AcView { acViewNormal = 0, acViewDesign = 1, acViewPreview = 2, acViewPivotTable = 3, acViewPivotChart = 4, acViewReport = 5, acViewLayout = 6 }
    public enum AcProjectType { acNull = 0, acADP = 1, acMDB = 2 }
    public enum AcCurrentView { acCurViewDesign = 0, acCurViewFormBrowse = 1, acCurViewDatasheet = 2, acCurViewPivotTable = 3, acCurViewPivotChart = 4, acCurViewPreview = 5, acCurViewReportBrowse = 6, acCurViewLayout = 7 }
    /// <summary>
    /// Only three of the many AcCommand members of Access are defined here.
    /// </summary>
    public enum AcCommand { acCmdSelectForm = 40, acCmdSelectReport = 321, acCmdSaveObject = 4 }

    public class Application
    {
        private readonly OfficeHost.MainWindow _main;
        internal readonly List<AccessDocument> Open = new List<AccessDocument>();

        public Application()
        {
            _main = new OfficeHost.MainWindow(this);
            DoCmd = new DoCmd(this);
            Forms = new Forms(this);
            Reports = new Reports(this);
            CommandBars = new CommandBars(_main.MenuBar);
        }

        internal OfficeHost.MainWindow MainWindow { get { return _main; } }

        /// <summary>
        /// Fixed at "14.0" here, while Access gives the version of the installation that is
        /// running.
        /// </summary>
        public string Version { get { return "14.0"; } }
        public string Name { get { return "Microsoft Access"; } }
        public _CurrentProject CurrentProject { get; private set; }
        public DoCmd DoCmd { get; private set; }
        public Forms Forms { get; private set; }
        public Reports Reports { get; private set; }
        public CommandBars CommandBars { get; private set; }
        public bool Visible { get { return _main.Visible; } set { _main.Visible = value; } }

        public int hWndAccessApp()
        {
            return _main.Handle.ToInt32();
        }

        /// <summary>Opens a database: a folder with Forms and Reports subfolders of definitions.</summary>
        public void OpenCurrentDatabase(string filepath, bool Exclusive = false, string bstrPassword = "")
        {
            // The database is a folder here, not an .mdb or .accdb file as in Access, and
            // Exclusive and bstrPassword are ignored.
            if (!Directory.Exists(filepath)) throw new FileNotFoundException("Microsoft Access can't find the database", filepath);
            CloseCurrentDatabase();
            CurrentProject = new _CurrentProject(Path.GetFullPath(filepath));
            _main.DatabaseOpened();
        }

        public void CloseCurrentDatabase()
        {
            foreach (var doc in Open.ToList()) doc.Close(AcCloseSave.acSaveNo);
            CurrentProject = null;
            _main.DatabaseOpened();
        }

        /// <summary>Writes an object's definition to a file.</summary>
        public void SaveAsText(AcObjectType ObjectType, string ObjectName, string FileName)
        {
            File.Copy(DefinitionFile(ObjectType, ObjectName), FileName, true);
        }

        internal _CurrentProject Project()
        {
            if (CurrentProject == null) throw new InvalidOperationException("There is no current database.");
            return CurrentProject;
        }

        internal static string Folder(AcObjectType type)
        {
            switch (type)
            {
                case AcObjectType.acForm: return "Forms";
                case AcObjectType.acReport: return "Reports";
                case AcObjectType.acMacro: return "Macros";
                case AcObjectType.acModule: return "Modules";
                case AcObjectType.acQuery: return "Queries";
                default: return "Tables";
            }
        }

        internal string DefinitionFile(AcObjectType type, string name)
        {
            string file = Path.Combine(Project().FullName, Folder(type), name + ".txt");
            if (!File.Exists(file)) throw new ArgumentException("Microsoft Access can't find the object '" + name + "'.");
            return file;
        }

        internal AccessDocument FindOpen(AcObjectType type, string name)
        {
            return Open.FirstOrDefault(d => d.ObjectType == type && string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase));
        }
    }

    public class DoCmd
    {
        private readonly Application _app;
        internal DoCmd(Application app) { _app = app; }

        public void OpenForm(object FormName, AcFormView View = AcFormView.acNormal, object FilterName = null, object WhereCondition = null,
                             AcFormOpenDataMode DataMode = AcFormOpenDataMode.acFormPropertySettings, AcWindowMode WindowMode = AcWindowMode.acWindowNormal, object OpenArgs = null)
        {
            // FilterName, WhereCondition, DataMode and OpenArgs are ignored here, while Access
            // filters the records, sets the data mode and hands OpenArgs to the form.
            string name = Convert.ToString(FormName);
            var doc = _app.FindOpen(AcObjectType.acForm, name);
            if (doc == null)
            {
                int view = View == AcFormView.acDesign ? 0 : View == AcFormView.acFormDS ? 2 : 1;
                doc = new FormClass(_app, name, _app.DefinitionFile(AcObjectType.acForm, name), view, null);
                _app.Open.Add(doc);
                if (WindowMode != AcWindowMode.acHidden) doc.ShowWindow();
            }
            else if (WindowMode != AcWindowMode.acHidden) doc.ShowWindow();
        }

        public void OpenReport(object ReportName, AcView View = AcView.acViewNormal, object FilterName = null, object WhereCondition = null,
                               AcWindowMode WindowMode = AcWindowMode.acWindowNormal, object OpenArgs = null)
        {
            string name = Convert.ToString(ReportName);
            var doc = _app.FindOpen(AcObjectType.acReport, name);
            if (doc == null)
            {
                // The default acViewNormal shows the report in a window in preview (view 5) in
                // this stub, whereas Access prints the report at once in that view.
                int view = View == AcView.acViewDesign ? 0 : View == AcView.acViewReport ? 6 : 5;
                doc = new ReportClass(_app, name, _app.DefinitionFile(AcObjectType.acReport, name), view);
                _app.Open.Add(doc);
                if (WindowMode != AcWindowMode.acHidden) doc.ShowWindow();
            }
            else if (WindowMode != AcWindowMode.acHidden) doc.ShowWindow();
        }

        /// <summary>Closes an open form or report; acSaveYes writes its definition back first.
        /// Closing an object that is not open does nothing.</summary>
        public void Close(AcObjectType ObjectType = AcObjectType.acDefault, object ObjectName = null, AcCloseSave Save = AcCloseSave.acSavePrompt)
        {
            AccessDocument doc;
            if (ObjectName == null || ObjectType == AcObjectType.acDefault)
                doc = _app.Open.LastOrDefault();
            else
                doc = _app.FindOpen(ObjectType, Convert.ToString(ObjectName));
            if (doc != null) doc.Close(Save);
        }

        /// <summary>Selecting the form or report (what acCmdSelectForm does in design view)
        /// gives its window the focus; other commands have nothing to act on here.</summary>
        public void RunCommand(AcCommand Command)
        {
            var doc = _app.Open.LastOrDefault();
            // acCmdSaveObject does nothing in this stub, while Access saves the active object with
            // it.
            if (doc != null && (Command == AcCommand.acCmdSelectForm || Command == AcCommand.acCmdSelectReport)) doc.SetFocus();
        }
    }

    public class _CurrentProject
    {
        internal _CurrentProject(string folder)
        {
            FullName = folder;
            Name = System.IO.Path.GetFileName(folder);
            Connection = new ADODB.Connection { ConnectionString = "Provider=Microsoft.Office.Interop.Access;Data Source=" + folder };
            Connection.Open();
            AllForms = new AllObjects(this, AcObjectType.acForm);
            AllReports = new AllObjects(this, AcObjectType.acReport);
            AllMacros = new AllObjects(this, AcObjectType.acMacro);
        }

        public string Name { get; private set; }
        public string FullName { get; private set; }
        public string Path { get { return System.IO.Path.GetDirectoryName(FullName); } }
        public ADODB.Connection Connection { get; private set; }
        /// <summary>
        /// Always acMDB and never a web database here, while Access reports the kind of database
        /// that is open.
        /// </summary>
        public AcProjectType ProjectType { get { return AcProjectType.acMDB; } }
        public bool IsWeb { get { return false; } }
        public AllObjects AllForms { get; private set; }
        public AllObjects AllReports { get; private set; }
        public AllObjects AllMacros { get; private set; }
    }

    /// <summary>The objects of one type in the database, in name order.</summary>
    public class AllObjects : IEnumerable
    {
        private readonly _CurrentProject _project;
        private readonly AcObjectType _type;

        internal AllObjects(_CurrentProject project, AcObjectType type) { _project = project; _type = type; }

        private List<AccessObject> Items()
        {
            string dir = Path.Combine(_project.FullName, Application.Folder(_type));
            if (!Directory.Exists(dir)) return new List<AccessObject>();
            return Directory.GetFiles(dir, "*.txt").OrderBy(f => f, StringComparer.OrdinalIgnoreCase)
                            .Select(f => new AccessObject(Path.GetFileNameWithoutExtension(f), _type, f)).ToList();
        }

        public int Count { get { return Items().Count; } }

        public AccessObject this[object Index]
        {
            get
            {
                var items = Items();
                string s = Index as string;
                AccessObject o = s != null ? items.Find(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                           : items[Convert.ToInt32(Index)];
                if (o == null) throw new ArgumentException("Microsoft Access can't find the object '" + s + "'.");
                return o;
            }
        }

        public IEnumerator GetEnumerator() { return Items().GetEnumerator(); }
    }

    public class AccessObject
    {
        private readonly string _file;

        internal AccessObject(string name, AcObjectType type, string file)
        {
            Name = name; Type = type; _file = file;
        }

        public string Name { get; private set; }
        public AcObjectType Type { get; private set; }
        public string FullName { get { return _file; } }
        /// <summary>The object's Description, as its definition gives it.</summary>
        public Properties Properties { get { return new Properties(this, DefinitionNode.Load(_file)); } }
    }

    /// <summary>The open forms (or reports), in the order they were opened; the hidden ones too.</summary>
    public abstract class OpenObjects<T> : IEnumerable where T : AccessDocument
    {
        private readonly Application _app;
        private readonly AcObjectType _type;

        internal OpenObjects(Application app, AcObjectType type) { _app = app; _type = type; }

        private List<T> Items() { return _app.Open.Where(d => d.ObjectType == _type).Cast<T>().ToList(); }

        public int Count { get { return Items().Count; } }

        public T this[object Index]
        {
            get
            {
                var items = Items();
                string s = Index as string;
                T d = s != null ? items.Find(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                : items.ElementAtOrDefault(Convert.ToInt32(Index));
                if (d == null)
                    throw new ArgumentException("Microsoft Access can't find the " + (_type == AcObjectType.acForm ? "form" : "report") + " '" + s + "' referred to.");
                return d;
            }
        }


        public IEnumerator GetEnumerator() { return Items().GetEnumerator(); }
    }

    public class Forms : OpenObjects<Form>
    {
        internal Forms(Application app) : base(app, AcObjectType.acForm) { }
    }

    public class Reports : OpenObjects<Report>
    {
        internal Reports(Application app) : base(app, AcObjectType.acReport) { }
    }
}
