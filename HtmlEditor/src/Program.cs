/*
 * Starts the editor by setting up Windows Forms rendering and a handler for unhandled exceptions,
 * then takes a file path from the command line and runs an Editor window, loaded with that file or
 * empty. Title gives the name from the assembly title attribute.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.IO;

namespace HtmlEditor
{
    static class Program
    {
        /// <summary>
        /// Returns the Title defined in the Assembly header, or the
        /// executable's file name when no title is set.
        /// </summary>
        public static string Title
        {
            get
            {
                object[] attributes =
                  Assembly.GetExecutingAssembly().GetCustomAttributes(
                    typeof(AssemblyTitleAttribute), false);

                if (attributes.Length > 0)
                {
                    AssemblyTitleAttribute Title =
                      (AssemblyTitleAttribute)attributes[0];

                    if (!String.IsNullOrEmpty(Title.Title))
                        return Title.Title;
                }
                // Falls back to the assembly's CodeBase, a URI, keeping only its file name without
                // extension.
                return System.IO.Path.GetFileNameWithoutExtension(Assembly.GetExecutingAssembly().CodeBase);
            }
        }

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // Both rendering settings must be made before any window is created.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            ExceptionManager.UnhandledExceptionManager.AddHandler();

            string FileToLoad = string.Empty;

            // With two arguments the second is used; with none or more than two, no file is
            // chosen.
            if (args.Length == 2)
                FileToLoad = args[1];
            else if (args.Length == 1)
                FileToLoad = args[0];

            // File.Exists is false for an empty string, so a missing path also opens an empty
            // editor.
            if (!File.Exists(FileToLoad))
                FileToLoad = string.Empty;

            if (FileToLoad.Length == 0)
            {
                Editor wnd = new Editor();
                Application.Run(wnd);
            }
            else
            {
                Editor wnd = new Editor(FileToLoad);
                Application.Run(wnd);
            }
        }
    }
}
