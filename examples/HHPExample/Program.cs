// Example for HHPEditor: one verb per job (read, write, create, compile, language and font lookups, options).
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Resources;
using HHPEditor;

namespace HHPExample
{
    /// <summary>
    /// The first argument picks a verb, ignoring case. Each verb's method returns the process exit
    /// code: 0 on success, 1 otherwise.
    /// </summary>
    internal static class Program
    {
        /// <summary>
        /// Printed when no verb is given or the verb is unknown.
        /// </summary>
        private const string Usage =
@"HHPExample read <project.hhp>                  print the sections of a project
HHPExample write <project.hhp> <out.hhp>       read a project and write it back
HHPExample create <folder/name.hhp> [title] [language] [font,size]
                                               new project from the templates (hhp, hhc, hhk, hproj)
HHPExample compile <project.hhp>               compile to .chm (hhc.exe: bin/HTML Help Workshop)
HHPExample lcid [0x407 | ""German (Germany)""]   language lookup (no argument: all languages)
HHPExample fonts <language>                    fonts offered for a language, e.g. Japanese
HHPExample options <project.hhp>               the project's options file (.hproj)";

        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length == 0) { Console.WriteLine(Usage); return 1; }
            string arg1 = args.Length > 1 ? args[1] : null;
            switch (args[0].ToLowerInvariant())
            {
                case "read": return Read(Full(arg1));
                case "write": return Write(Full(arg1), Full(args[2]));
                // Title and language default to empty text and the font to null. For example:
                // create help/my.hhp "My Help" "German (Germany)" "Arial,10".
                case "create": return Create(Full(arg1), args.Length > 2 ? args[2] : "", args.Length > 3 ? args[3] : "", args.Length > 4 ? args[4] : null);
                case "compile": return Compile(Full(arg1));
                // The raw argument is passed here, because null means "list all languages".
                case "lcid": return Lcid(arg1);
                case "fonts": return Fonts(arg1);
                case "options": return ProjectOptions(Full(arg1));
                default: Console.WriteLine(Usage); return 1;
            }
        }

        private static string Full(string path)
        {
            return Path.GetFullPath(path);
        }

        private static int Read(string hhpFile)
        {
            // The reader returns null when the project cannot be read, and that becomes exit code
            // 1.
            HHP hhp = new HHPReader().Read(hhpFile);
            if (hhp == null) return 1;
            Console.WriteLine("[OPTIONS]");
            // Walks every public property of the options by reflection. Properties whose text is
            // empty or null are left out, so only the options that are set are printed.
            foreach (PropertyInfo p in typeof(HHPOptions).GetProperties())
            {
                object value = p.GetValue(hhp.Options, null);
                if (value != null && value.ToString().Length > 0) Console.WriteLine("  " + p.Name + " = " + value);
            }
            Console.WriteLine("[WINDOWS]");
            foreach (Window w in hhp.Windows.Values)
            {
                Console.WriteLine("  " + w.WindowType + ": title \"" + w.TitleBar + "\", contents " + w.TOCFile + ", index " + w.IndexFile
                    + ", default " + w.DefaultFile + ", position " + w.WindowPosition.ToString());
                Console.WriteLine("    navigation pane " + w.NavigationPaneStyles.ToString() + " (tri-pane " + w.NavigationPaneStyles.UseTriPaneWindow
                    + ", search tab " + w.NavigationPaneStyles.IncludeSearchTab + "), width " + w.NavigationPaneWidth
                    + ", buttons " + w.ButtonsToShow.ToString() + " (print " + w.ButtonsToShow.Print + ", options " + w.ButtonsToShow.Options + ")");
                Console.WriteLine("    line: " + w.ToString());
            }
            Console.WriteLine("[FILES]");
            foreach (string f in hhp.Files) Console.WriteLine("  " + f);
            Console.WriteLine("[ALIAS]");
            foreach (string i in hhp.AliasIncludes) Console.WriteLine("  #include " + i);
            foreach (DictionaryEntry a in hhp.Aliases) Console.WriteLine("  " + a.Key + " = " + a.Value);
            Console.WriteLine("[MAP]");
            foreach (string i in hhp.MappingIncludes) Console.WriteLine("  #include " + i);
            foreach (DictionaryEntry m in hhp.Mappings) Console.WriteLine("  " + m.Key + " = " + m.Value);
            return 0;
        }

        private static int Write(string hhpFile, string outFile)
        {
            // Round trip: the project is read, written to outFile, and that file is echoed so it
            // can be compared with the input.
            HHP hhp = new HHPReader().Read(hhpFile);
            if (hhp == null) return 1;
            new HHPWriter().Write(hhp, outFile);
            Console.Write(File.ReadAllText(outFile));
            return 0;
        }

        private static int Create(string hhpFile, string title, string language, string font)
        {
            // The language is checked before any file is written. LCID 0 marks a language that was
            // not found.
            if (language.Length > 0 && new LcidLanguage(language).LCID == 0) { Console.WriteLine("unknown language: " + language); return 1; }
            // The .hhp template is a resource of HHPEditor; CreateNewHelpProjectFile takes it as a file.
            string template = Path.GetTempFileName();
            // The template text comes from the "HhpTemplate" string resource in HHPEditor's
            // assembly.
            File.WriteAllText(template, new ResourceManager("HHPEditor.Properties.Resources", typeof(HHPCreator).Assembly).GetString("HhpTemplate"));
            HHPCreator creator = new HHPCreator(hhpFile);
            creator.Title = title;
            if (language.Length > 0) creator.Language = new LcidLanguage(language).HHPLanguageName;
            // "Arial,10" gives family "Arial" and size 10. The size is parsed with the current
            // culture.
            if (font != null) creator.DefaultFont = new Font(font.Split(',')[0], float.Parse(font.Split(',')[1]));
            bool ok = creator.CreateNewHelpProjectFile(template);
            // The temporary template is deleted whether creation succeeded or not.
            File.Delete(template);
            // Lists every file in the project's folder that has the project name with any
            // extension.
            foreach (string f in Directory.GetFiles(Path.GetDirectoryName(hhpFile), creator.ProjectName + ".*"))
                Console.WriteLine(f);
            Console.WriteLine(ok ? "created" : "not created");
            return ok ? 0 : 1;
        }

        private static int Compile(string hhpFile)
        {
            // HHPCompiler looks for "%ProgramFiles%\HTML Help Workshop\hhc.exe"; unless set, point it at
            // this program's folder, where the hhc.exe stand-in is built into "HTML Help Workshop".
            if (Environment.GetEnvironmentVariable("ProgramFiles") == null)
                Environment.SetEnvironmentVariable("ProgramFiles", AppDomain.CurrentDomain.BaseDirectory);
            HHP hhp = new HHPReader().Read(hhpFile);
            if (hhp == null) return 1;
            HHPCompiler compiler = new HHPCompiler(hhp);
            compiler.CopyProjectStarted += delegate { Console.WriteLine("copying the project"); };
            compiler.PreparationStarted += delegate { Console.WriteLine("preparing pages"); };
            // The sender of each FileProcessed event is printed as the file being processed.
            compiler.FileProcessed += delegate (object sender, lorbetec.ProgressEventArgs e) { Console.WriteLine("  " + sender); };
            compiler.HelpBuildingStarted += delegate { Console.WriteLine("running hhc.exe"); };
            bool ok = compiler.CompileHHP();
            Console.WriteLine("pages:");
            foreach (string f in compiler.HtmlFiles) Console.WriteLine("  " + f);
            // The log path is relative to the project folder. An unset option gives null, and
            // File.Exists(null) is false, so nothing is printed.
            string log = hhp.Options.ErrorLogFile == null ? null : Path.Combine(Path.GetDirectoryName(hhpFile), hhp.Options.ErrorLogFile);
            if (File.Exists(log))   // a compile that stopped before hhc.exe ran wrote none
                Console.Write("log:" + Environment.NewLine + File.ReadAllText(log));
            // The compiled file's name is also taken as relative to the project folder.
            Console.WriteLine(ok ? "compiled: " + Path.Combine(Path.GetDirectoryName(hhpFile), hhp.Options.CompiledFile) : "not compiled");
            return ok ? 0 : 1;
        }

        private static int Lcid(string language)
        {
            if (language == null)
            {
                foreach (LcidLanguage l in LcidLanguage.GetLanguages()) Console.WriteLine(l.HHPLanguageName);
                return 0;
            }
            // An argument starting with "0x", such as 0x407, goes to the overload that takes true.
            // Any other text, such as "German (Germany)", goes to the name overload.
            LcidLanguage lang = language.ToLowerInvariant().StartsWith("0x") ? new LcidLanguage(language, true) : new LcidLanguage(language);
            if (lang.LCID == 0) { Console.WriteLine("unknown language: " + language); return 1; }
            Console.WriteLine("LCID " + lang.LCID + " (" + lang.LCIDhex + ")");
            Console.WriteLine("English name: " + lang.EnglishName + " / " + lang.EnglishNameNoRegion);
            Console.WriteLine("project language: " + lang.HHPLanguageName);
            Console.WriteLine("code page: " + lang.CodePage + " " + lang.CodePageWeb + ", encoding " + lang.LanguageEncoding.WebName);
            Console.WriteLine("font charset: " + lang.FontCharSet);
            return 0;
        }

        private static int Fonts(string language)
        {
            // Empty font names are shown as "(none)" so they stay visible.
            foreach (string f in new LanguageFonts(language, true).Fonts) Console.WriteLine(f.Length == 0 ? "(none)" : f);
            return 0;
        }

        private static int ProjectOptions(string hhpFile)
        {
            // Folder and name are set on the static HelpCaptureOptions first, and the lines below
            // then read its properties.
            HelpCaptureOptions.ProjectFolder = Path.GetDirectoryName(hhpFile);
            HelpCaptureOptions.ProjectName = Path.GetFileNameWithoutExtension(hhpFile);
            Console.WriteLine("options file: " + HelpCaptureOptions.OptionsFile);
            Console.WriteLine("default doc type: " + HelpCaptureOptions.DefaultDocType);
            Console.WriteLine("use XHTML: " + HelpCaptureOptions.DefaultUseXhtml);
            Console.WriteLine("image folder: " + HelpCaptureOptions.Options.StoringConfig.ImageFolder);
            return 0;
        }
    }
}
