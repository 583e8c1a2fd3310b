// Stand-in for Microsoft Access as an add-in host: starts on a database (a folder of SaveAsText
// definitions) given on the command line, loads the COM add-ins the way Office does
// (CreateObject(ProgId), then OnConnection with ext_cm_Startup, OnAddInsUpdate and
// OnStartupComplete), runs the main window, and disconnects them on exit.
//   Office.exe [database folder] [/addin:ProgId ...]    (default add-in: zalnolor.Connect)
using System;
using System.Collections.Generic;
using System.Reflection;
using Extensibility;
using Microsoft.Office.Core;
using Access = Microsoft.Office.Interop.Access;
using WF = System.Windows.Forms;

namespace OfficeHost
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            WF.Application.EnableVisualStyles();
            var progIds = new List<string>();
            string database = null;
            foreach (string a in args)
            {
                if (a.StartsWith("/addin:", StringComparison.OrdinalIgnoreCase)) progIds.Add(a.Substring(7));
                else database = a;
            }
            if (progIds.Count == 0) progIds.Add("zalnolor.Connect");

            var app = new Access.Application();
            if (database != null) app.OpenCurrentDatabase(database);
            app.MainWindow.Show();
            var addins = LoadAddIns(app, progIds);
            WF.Application.Run(app.MainWindow);
            UnloadAddIns(addins);
            return 0;
        }

        /// <summary>Makes each add-in by its ProgId (its assembly being the ProgId's first part,
        /// beside this program, as the registration of a COM add-in names it) and connects it.</summary>
        public static List<IDTExtensibility2> LoadAddIns(Access.Application app, IEnumerable<string> progIds)
        {
            var loaded = new List<IDTExtensibility2>();
            foreach (string progId in progIds)
            {
                try
                {
                    Assembly.Load(new AssemblyName(progId.Split('.')[0]));
                    var addin = (IDTExtensibility2)Microsoft.VisualBasic.Interaction.CreateObject(progId);
                    Array custom = new object[0];
                    addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, new COMAddIn(progId) { Connect = true }, ref custom);
                    loaded.Add(addin);
                }
                catch (Exception ex)
                {
                    WF.MessageBox.Show("The add-in " + progId + " could not be loaded.\n\n" + ex.Message, "Microsoft Access",
                                       WF.MessageBoxButtons.OK, WF.MessageBoxIcon.Warning);
                }
            }
            foreach (var addin in loaded)
            {
                Array custom = new object[0];
                addin.OnAddInsUpdate(ref custom);
                addin.OnStartupComplete(ref custom);
            }
            return loaded;
        }

        public static void UnloadAddIns(List<IDTExtensibility2> addins)
        {
            foreach (var addin in addins)
            {
                Array custom = new object[0];
                try
                {
                    addin.OnBeginShutdown(ref custom);
                    addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
                }
                catch (Exception) { }
            }
        }
    }
}
