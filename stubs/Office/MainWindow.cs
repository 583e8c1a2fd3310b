// Stand-in for the Microsoft Access main window: an MDI parent with File, Tools and Window menus
// (the command bars add-ins extend) and a list of the database's forms and reports, which open
// on a double click.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Access = Microsoft.Office.Interop.Access;

namespace OfficeHost
{
    internal sealed class MainWindow : Form
    {
        private readonly Access.Application _app;
        private readonly ListBox _objects = new ListBox();
        private int _cascade;

        public readonly MenuStrip MenuBar = new MenuStrip();

        public MainWindow(Access.Application app)
        {
            _app = app;
            Text = "Microsoft Access (stand-in)";
            IsMdiContainer = true;
            StartPosition = FormStartPosition.Manual;
            Location = new Point(0, 0);
            Size = new Size(1200, 900);

            var file = new ToolStripMenuItem("&File") { Tag = 30002 };
            file.DropDownItems.Add("&Open Database...", null, (s, e) => OpenDatabase());
            file.DropDownItems.Add("&Close Database", null, (s, e) => _app.CloseCurrentDatabase());
            file.DropDownItems.Add(new ToolStripSeparator());
            file.DropDownItems.Add("E&xit", null, (s, e) => Close());
            var tools = new ToolStripMenuItem("&Tools") { Tag = 30007 };
            tools.DropDownItems.Add("&Close All Objects", null, (s, e) => CloseAll());
            var window = new ToolStripMenuItem("&Window") { Tag = 30009 };
            MenuBar.Items.AddRange(new ToolStripItem[] { file, tools, window });
            MenuBar.MdiWindowListItem = window;
            MainMenuStrip = MenuBar;

            _objects.Dock = DockStyle.Left;
            _objects.Width = 200;
            _objects.DoubleClick += (s, e) => OpenSelected();
            Controls.Add(_objects);
            Controls.Add(MenuBar);
        }

        /// <summary>Fills the object list and the title from the current database.</summary>
        public void DatabaseOpened()
        {
            _objects.Items.Clear();
            var project = _app.CurrentProject;
            Text = project == null ? "Microsoft Access (stand-in)" : project.Name + " : Database - Microsoft Access (stand-in)";
            if (project == null) return;
            foreach (Access.AccessObject o in project.AllForms) _objects.Items.Add("Form: " + o.Name);
            foreach (Access.AccessObject o in project.AllReports) _objects.Items.Add("Report: " + o.Name);
        }

        public void ShowChild(Form child)
        {
            child.MdiParent = this;
            child.StartPosition = FormStartPosition.Manual;
            child.Location = new Point(10 + _cascade * 24, 10 + _cascade * 24);
            _cascade = (_cascade + 1) % 8;
            child.Show();
        }

        private void OpenSelected()
        {
            string item = _objects.SelectedItem as string;
            if (item == null) return;
            try
            {
                if (item.StartsWith("Form: ")) _app.DoCmd.OpenForm(item.Substring(6));
                else _app.DoCmd.OpenReport(item.Substring(8), Access.AcView.acViewPreview);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Microsoft Access", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void OpenDatabase()
        {
            // The database here is a folder of SaveAsText files picked in a folder dialog, where
            // Access opens a database file.
            using (var dlg = new FolderBrowserDialog { Description = "Database folder" })
            {
                if (dlg.ShowDialog(this) == DialogResult.OK) _app.OpenCurrentDatabase(dlg.SelectedPath);
            }
        }

        private void CloseAll()
        {
            while (_app.Forms.Count > 0 || _app.Reports.Count > 0)
            {
                foreach (Access.Form f in _app.Forms) { _app.DoCmd.Close(Access.AcObjectType.acForm, f.Name, Access.AcCloseSave.acSaveNo); break; }
                foreach (Access.Report r in _app.Reports) { _app.DoCmd.Close(Access.AcObjectType.acReport, r.Name, Access.AcCloseSave.acSaveNo); break; }
            }
        }
    }
}
