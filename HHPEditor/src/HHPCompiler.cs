/*
 * Builds a compiled help file from a help project. CompileHHP drives the run: it gathers the
 * project's HTML pages unless HtmlFiles was already set, may write a file list that the project
 * includes, and finds hhc.exe through the registry. It then copies the project folder to a temp
 * directory, re-encodes the pages, contents and index there to the project language's encoding,
 * runs the compiler and copies the result back. GetHtmlFiles, GetLinksFromFile and
 * AddFileToFilelist fill the shared _htmlFiles list, which CreateFileList and the preparation loop
 * then read. _counter is shared by the scanning helpers so they can yield to the UI.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Globalization;
using System.Text;
using System.Collections.Generic;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using HtmlAgilityPack;
using lorbetec;
using System.Runtime.InteropServices;
using HtmlHelpContentTree;
using HtmlDocument = HtmlAgilityPack.HtmlDocument;
using Utils = lorbetec.Utils;

namespace HHPEditor
{
    /// <summary>
    /// One instance serves one project. _htmlFiles and _counter persist between calls, so a second
    /// CompileHHP on the same instance reuses the page list built by the first instead of scanning
    /// again.
    /// </summary>
    public class HHPCompiler
    {
        //---------------------------------------------------------------------
        private static int GetThreadLocale() { return System.Threading.Thread.CurrentThread.CurrentCulture.LCID; }

        //---------------------------------------------------------------------
        public event EventHandler CopyProjectStarted = delegate { };
        /// <summary>
        /// Every event starts with an empty delegate, so raising one never needs a null check. In a
        /// full run they fire in this order: FileListCreatingStarted, CopyProjectStarted,
        /// PreparationStarted, FileProcessed per page, HelpBuildingStarted, CompileEnded.
        /// </summary>
        public event EventHandler PreparationStarted = delegate { };
        public event EventHandler HelpBuildingStarted = delegate { };
        public event EventHandler CompileEnded = delegate { };
        public event ProgressEventHandler FileProcessed = delegate { };
        public event EventHandler FileListCreatingStarted = delegate { };

        //---------------------------------------------------------------------
        private HHP _hhp = null;
        /// <summary>
        /// Call counter shared by AddFileToFilelist and GetFiles; on every tenth call it is reset
        /// and Application.DoEvents runs, so a long scan keeps the window responsive.
        /// </summary>
        private int _counter = 0;
        /// <summary>
        /// Maps an entity to plain ASCII text. PrepareHtmlFile decodes each key to its character
        /// and replaces that character in the page, e.g. a right single quote becomes an
        /// apostrophe.
        /// </summary>
        private Dictionary<string, string> _unallowedCharacters = new Dictionary<string, string>() {
            { "&#8209;", "-"},
            { "&ndash;", "-"},
            { "&lsquo;", "'"},
            { "&rsquo;", "'"},
            { "&ldquo;", "\""},
            { "&rdquo;", "\""},
            { "&hellip;", "..."},
        };

        /// <summary>
        /// Entities whose decoded character PrepareHtmlFile writes back in named form, so the
        /// character survives the output encoding.
        /// </summary>
        private List<string> _entities = new List<string>() { 
            "&nbsp;",
            "&copy;",
            "&reg;",
            "&mdash;"
        };

        /// <summary>
        /// Absolute paths of the pages to compile, lowercased where the file system ignores case.
        /// It stays null until GetHtmlFiles builds it or a caller assigns HtmlFiles.
        /// </summary>
        private List<string> _htmlFiles = null;

        //---------------------------------------------------------------------
        public HHPCompiler(HHP hhp)
        {
            // Only stores the project; no scanning happens until CompileHHP is called.
            _hhp = hhp;
        }

        //---------------------------------------------------------------------
        public List<string> HtmlFiles
        {
            // A caller may assign a ready list here; CompileHHP then skips GetHtmlFiles and uses
            // the assigned list as it is.
            get { return _htmlFiles; }
            set { _htmlFiles = value; }
        }

        //---------------------------------------------------------------------
        public bool CompileHHP()
        {
            // Becomes true only when the compiled file was found in the temp copy and copied back
            // to the project folder.
            bool result = false;
            bool hasLogFile = false;
            string logFile = null;

            // Raised before scanning, which can take long on large projects because every page is
            // parsed.
            FileListCreatingStarted(null, EventArgs.Empty);

            // Create a list of all needed html files
            if (HtmlFiles == null)
                GetHtmlFiles(); // Create a list of html files 
            // Runs before the project folder is copied, so a file list written here is part of the
            // copy that the compiler reads.
            CreateFileList(); // Create a flat list of all needed support files

            // Get some items
            LcidLanguage lang = new LcidLanguage(_hhp.Options.Language, true);
            // Project folder: the source of the copy, and the base against which pages are mapped
            // into the temp copy.
            DirectoryInfo currentDirectory = new DirectoryInfo(Path.GetDirectoryName(_hhp.Filename));
            // Working copy; the compiler runs here, so the pages are re-encoded in the copy and
            // the project's own files stay untouched.
            DirectoryInfo destDirectory = new DirectoryInfo(Utils.GetTempDirectory());

            // Find the location of hhc
            string hhcExeFile = HHPCompiler.GetHhcExeFile();
            // Without the compiler the run stops here: the user may open the download page, then
            // CompileEnded fires and false is returned.
            if (hhcExeFile == null)
            {
                string msg = "Compilation of chm file is not possible because hhc.exe was not found." +
                             "<br/>Do you want to download and install Microsoft HTML Help Workshop?";
                eTaskDialogResult answer = Utils.ShowMessage(msg, eTaskDialogIcon.ErrorMessage, "Help Editor", "hhc.exe not found!", eTaskDialogButton.Ok | eTaskDialogButton.Cancel);
                if (answer == eTaskDialogResult.Ok)
                {
                    try
                    {
                        // Mono cannot hand an address to the shell: on Unix the desktop's opener (xdg-open) takes it.
                        if (Environment.OSVersion.Platform == PlatformID.Unix) Process.Start("xdg-open", "http://vendor.example/html_help_workshop.htm");
                        else Process.Start("http://vendor.example/html_help_workshop.htm");
                    }
                    catch
                    {
                    }
                }
                CompileEnded(null, EventArgs.Empty);
                return result;
            }

            // Check language
            if (File.Exists(hhcExeFile))
            {
                // The locale launcher runs the compiler under the project's LCID when Windows runs
                // under another one.
                bool useSbAppLocale = false;
                string fileName = string.Empty;
                string args = string.Empty;
                string sbAppLocale = Path.Combine(AppPath(), "SBAppLocale.exe");
                // LCID 1033 never needs the launcher. For example, a project LCID of 1031 under a
                // thread culture of 1033 sets useSbAppLocale; a project LCID equal to the thread
                // culture's LCID does not.
                if ((lang.LCID != 1033) && (lang.LCID != HHPCompiler.GetThreadLocale()))
                {
                    useSbAppLocale = true;
                    if (!File.Exists(sbAppLocale))
                    {
                        string msg = "<font size=\"7\">Your current Windows language version (LCID = " +
                                     CultureInfo.CurrentCulture.LCID.ToString() +
                                     ") does not support correct compilation of your help project." +
                                     "<br/>You can either switch to a Windows version which supports your help project language or install SBAppLocale.exe" +
                                     "<br/>Do you want to download and install SBAppLocale.exe – location: " +
                                     AppPath() + "?</font>";
                        // Yes opens the download page and No declines; both end the run. Cancel
                        // continues and compiles without the launcher.
                        eTaskDialogResult answer = Utils.ShowMessage(msg, eTaskDialogIcon.ErrorMessage, "Help Editor", "SBAppLocale.exe not found!", eTaskDialogButton.Yes | eTaskDialogButton.No | eTaskDialogButton.Cancel);
                        if (answer == eTaskDialogResult.Yes)
                        {
                            try
                            {
                                if (Environment.OSVersion.Platform == PlatformID.Unix) Process.Start("xdg-open", "http://vendor.example/downloadsbapplocale.htm");
                                else Process.Start("http://vendor.example/downloadsbapplocale.htm");
                            }
                            catch
                            {
                            }
                        }
                        if (answer == eTaskDialogResult.Yes || answer == eTaskDialogResult.No)
                        {
                            CompileEnded(null, EventArgs.Empty);
                            return result;
                        }
                        else
                        {
                            // Cancel: compilation goes on with hhc.exe started directly, under the
                            // current locale.
                            useSbAppLocale = false;
                        }
                    }
                }

                CopyProjectStarted(null, EventArgs.Empty);

                // Copies the whole project folder, including any file list written by
                // CreateFileList.
                Utils.CopyDirectory(currentDirectory, destDirectory, false);
                // Counts every listed entry, including missing files, so progress can jump, e.g.
                // from 3 of 10 to 5 of 10 when file 4 is missing.
                int counter = 0;

                PreparationStarted(null, EventArgs.Empty);

                foreach (string htmlFile in _htmlFiles)
                {
                    counter++;
                    if (File.Exists(htmlFile))
                    {
                        FileProcessed(Path.GetFileName(htmlFile), new ProgressEventArgs(counter, _htmlFiles.Count));

                        // Maps the source page to the same relative location inside the temp copy,
                        // e.g. a page in sub\a.htm of the project becomes sub\a.htm under the temp
                        // folder.
                        string fullFilename = Path.Combine(destDirectory.FullName, Utils.GetRelativePath(htmlFile, currentDirectory.FullName));
                        // Pages outside the project folder are not part of the copy and are left alone.
                        if (Utils.IsChildPath(htmlFile, currentDirectory.FullName))
                            PrepareHtmlFile(fullFilename, lang.LanguageEncoding);
                    }
                }

                // The contents and index files are read as UTF-8 and rewritten in the language
                // encoding, like the pages; a name without a file in the copy is skipped.
                string contentsFile = _hhp.Options.ContentsFile;
                if (contentsFile != null)
                {
                    contentsFile = Path.Combine(destDirectory.FullName, contentsFile);
                    if (File.Exists(contentsFile))
                        PrepareFile(contentsFile, lang.LanguageEncoding);
                }

                string indexFile = _hhp.Options.IndexFile;
                if (indexFile != null)
                {
                    indexFile = Path.Combine(destDirectory.FullName, indexFile);
                    if (File.Exists(indexFile))
                        PrepareFile(indexFile, lang.LanguageEncoding);
                }


                // With the launcher the command becomes: SBAppLocale.exe -freeconsole <LCID>
                // "<hhc.exe path>" "<temp copy of the .hhp>". Without it, hhc.exe gets only the
                // quoted project path.
                if (useSbAppLocale)
                {
                    fileName = sbAppLocale;
                    args += "-freeconsole " + lang.LCID + " ";
                    args += "\"" + hhcExeFile + "\" \"" + Path.Combine(destDirectory.FullName, Path.GetFileName(_hhp.Filename)) + "\"";
                }
                else
                {
                    fileName = hhcExeFile;
                    args += "\"" + Path.Combine(destDirectory.FullName, Path.GetFileName(_hhp.Filename)) + "\"";
                }

                HelpBuildingStarted(null, EventArgs.Empty);

                ProcessStartInfo processStartInfo = new ProcessStartInfo();
                processStartInfo.FileName = fileName;
                processStartInfo.Arguments = args;

                // The log path comes from the project options and is taken relative to the project
                // folder; a rooted name is kept as it is by Path.Combine. An empty name means no
                // log.
                logFile = _hhp.Options.ErrorLogFile;
                if (logFile != null)
                {
                    if (logFile.Length > 0)
                    {
                        logFile = Path.Combine(Path.GetDirectoryName(_hhp.Filename), logFile);
                        hasLogFile = true;
                    }
                }
                if (hasLogFile)
                {
                    // Redirecting output requires UseShellExecute to be false; without a log the
                    // compiler is started through the shell and its output is not captured.
                    processStartInfo.UseShellExecute = false;
                    processStartInfo.RedirectStandardOutput = true;
                }
                else
                {
                    processStartInfo.UseShellExecute = true;
                }

                Process proc = Process.Start(processStartInfo);
                using (proc)
                {
                    if (hasLogFile)
                    {
                        using (StreamReader reader = proc.StandardOutput)
                        {
                            // Output is read to the end before WaitForExit, so a full output pipe
                            // cannot block the compiler while this thread waits for it to exit.
                            string log = reader.ReadToEnd();
                            // The log is overwritten on each run and written as UTF-8.
                            using (StreamWriter writer = new StreamWriter(logFile, false, Encoding.UTF8))
                            {
                                writer.Write(log);
                                writer.Flush();
                            }
                        }
                    }

                    proc.WaitForExit();
                }
            }
            else
            {
                Utils.ShowMessage("HTML help workshop is not installed.", eTaskDialogIcon.Information, "Help Editor", "", eTaskDialogButton.Ok);
            }

            // Copy result to main directory
            string fullCompiledFilename = Path.Combine(destDirectory.FullName, Path.GetFileName(_hhp.Options.CompiledFile));
            // Success is judged only by the compiled file existing in the temp copy, under the
            // file name part of the CompiledFile option.
            if (File.Exists(fullCompiledFilename))
            {
                try
                {
                    // Overwrites any earlier compiled file in the project folder.
                    File.Copy(fullCompiledFilename, Path.Combine(Path.GetDirectoryName(_hhp.Filename), Path.GetFileName(_hhp.Options.CompiledFile)), true);
                    result = true;
                }
                catch (Exception ex)
                {
                    Utils.ShowErrorMessage(ex, "HelpProject.CompileHHP");
                }
            }
            else
            {
                // On failure the log, when one was written, is opened so the user can read the
                // compiler's messages; otherwise a generic message is shown.
                if (hasLogFile)
                {
                    // Mono cannot start Notepad: on Unix the desktop's opener (xdg-open) takes the log.
                    if (Environment.OSVersion.Platform == PlatformID.Unix) Process.Start("xdg-open", "\"" + logFile + "\"");
                    else Process.Start("notepad.exe", logFile);
                }
                else
                {
                    Utils.ShowMessage("Compilation of HTML Help Project (hhp) was not successful, try compiling using HTML Help Workshop.", eTaskDialogIcon.ErrorMessage, "Help Editor", "Compilation was not successful", eTaskDialogButton.Ok);
                }
            }

            // Delete temp directory
            try
            {
                // Deletes the temp copy on success and failure alike; a failed delete is ignored.
                destDirectory.Delete(true);
            }
            catch { }

            // Raised on every return path of this method, so a caller can always close its
            // progress display.
            CompileEnded(null, EventArgs.Empty);

            return result;
        }

        //---------------------------------------------------------------------
        private void PrepareFile(string fullFilename, Encoding outputEncoding)
        {
            // Reads the file as UTF-8 and writes the same text back in outputEncoding. Characters
            // the target cannot represent are handled by that encoding's fallback.
            string fileContents = string.Empty;
            using (StreamReader reader = new StreamReader(fullFilename, Encoding.UTF8))
            {
                fileContents = reader.ReadToEnd();
                reader.Close();
            }
            using (StreamWriter writer = new StreamWriter(fullFilename, false, outputEncoding))
            {
                writer.Write(fileContents);
                writer.Flush();
                writer.Close();
            }
        }

        //---------------------------------------------------------------------
        private void PrepareHtmlFile(string htmlFile, Encoding outputEncoding)
        {
            string htmlcontent = string.Empty;
            Encoding htmlFileEncoding = null;

            // LoadHtmlFile reports the page's encoding through the ref parameter; null means none
            // was reported.
            HtmlDocument htmldoc = Utils.LoadHtmlFile(htmlFile, ref htmlFileEncoding);
            if (htmlFileEncoding != outputEncoding)
            {
                // Change encoding <meta charset="utf-8" />
                HtmlNode headNode = htmldoc.DocumentNode.SelectSingleNode("//meta[@http-equiv]");
                if (headNode != null)
                {
                    string attrValue = headNode.GetAttributeValue("content", string.Empty);
                    if (htmlFileEncoding != null)
                    {
                        // The content is lowercased, then the old encoding's web name is replaced,
                        // e.g. "text/html; charset=UTF-8" with output iso-8859-1 becomes
                        // "text/html; charset=iso-8859-1". The second replace covers a declaration
                        // that uses the encoding's display name.
                        attrValue = attrValue.ToLower().Replace(htmlFileEncoding.WebName.ToLower(), outputEncoding.WebName);
                        attrValue = attrValue.ToLower().Replace(htmlFileEncoding.EncodingName.ToLower(), outputEncoding.WebName);
                    }
                    else
                    {
                        // With no known source encoding the whole content value is replaced by a
                        // fresh declaration.
                        attrValue = "text//html; charset=" + outputEncoding.WebName;
                    }
                    headNode.SetAttributeValue("content", attrValue);
                }
            }
            // The serialized text is what the replacements below work on; the document is parsed
            // again from it afterwards.
            htmlcontent = htmldoc.DocumentNode.WriteContentTo();

            // Fix unallowed characters
            foreach (KeyValuePair<string, string> pair in _unallowedCharacters)
            {
                // es gibt Zeichen die in den wenigen Fällen in den HTML-Dateien vorkommen 
                // und die bei der Konvertierung wegfallen weil sie unbekannt sind sie  
                // haben die Konvertierung nach UTF-8 in diesen Fällen überlebt deswegen 
                // werden sie hier nochmal entfernt 

                string unallowedChar = HtmlEntity.DeEntitize(pair.Key);
                // For a non-UTF-8 source, the character is round-tripped through that encoding so
                // the search text matches what the loaded page holds. A character the encoding
                // cannot represent comes back as its fallback character ('?'); the page cannot
                // hold it, and it is not searched for.
                if ((htmlFileEncoding != null) && htmlFileEncoding != Encoding.UTF8)
                {
                    // UTF-8 bytes of the character, converted to the page's encoding and decoded
                    // again, so the comparison below shows whether the character survives that
                    // encoding.
                    byte[] htmlbytes = Encoding.UTF8.GetBytes(unallowedChar);
                    byte[] convbytes = Encoding.Convert(Encoding.UTF8, htmlFileEncoding, htmlbytes);
                    if (htmlFileEncoding.GetString(convbytes) != unallowedChar) continue;
                }
                htmlcontent = htmlcontent.Replace(unallowedChar, pair.Value);
            }

            // These characters are written back as named references, so they survive an output
            // encoding that has no code for them. For example, a no-break space becomes "&nbsp;".
            // This runs after the typographic replacements, on the serialized text.
            foreach (string entity in _entities)
            {
                // For example "&nbsp;" decodes to the no-break space character, which is then
                // searched for in the page text.
                string entityChar = HtmlEntity.DeEntitize(entity);
                if ((htmlFileEncoding != null) && (htmlFileEncoding != Encoding.UTF8))
                {
                    byte[] entitybytes = Encoding.UTF8.GetBytes(entityChar);
                    byte[] convbytes = Encoding.Convert(Encoding.UTF8, htmlFileEncoding, entitybytes);
                    // As above, a character that the encoding cannot represent is not searched for.
                    if (htmlFileEncoding.GetString(convbytes) != entityChar) continue;
                }
                htmlcontent = htmlcontent.Replace(entityChar, entity);
            }

            // A new document is parsed from the edited text, so the saved file reflects the string
            // replacements and is written in outputEncoding.
            htmldoc = new HtmlDocument();
            htmldoc.LoadHtml(htmlcontent);
            htmldoc.Save(htmlFile, outputEncoding);
        }

        //---------------------------------------------------------------------
        private static string GetSubKeyValue(Microsoft.Win32.RegistryKey registryKey, string registrySubKey, string valueName)
        {
            // Null is returned for a root other than the three handled, a missing key (OpenSubKey
            // returns null and the exception is caught), a missing value or a value that is not a
            // string.
            string result = null;
            try
            {
                if (registryKey == Microsoft.Win32.Registry.ClassesRoot)
                {
                    // Opened read-only with ExecuteKey rights; an empty value name reads the key's
                    // default value.
                    result = (string)Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(registrySubKey,
                        Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree,
                        System.Security.AccessControl.RegistryRights.ExecuteKey).GetValue(valueName);
                }
                else if (registryKey == Microsoft.Win32.Registry.LocalMachine)
                {
                    result = (string)Microsoft.Win32.Registry.LocalMachine.OpenSubKey(registrySubKey,
                        Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree,
                        System.Security.AccessControl.RegistryRights.ExecuteKey).GetValue(valueName);
                }
                else if (registryKey == Microsoft.Win32.Registry.CurrentUser)
                {
                    result = (string)Microsoft.Win32.Registry.CurrentUser.OpenSubKey(registrySubKey,
                        Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree,
                        System.Security.AccessControl.RegistryRights.ExecuteKey).GetValue(valueName);
                }
            }
            catch { }

            return result;
        }

        //---------------------------------------------------------------------
        private static string GetHhcExeFile()
        {
            // Tries four sources in turn and returns the first candidate hhc.exe path that exists
            // on disk, or null when none does. Each stage resets approot to null on failure, so
            // the next stage runs.
            int pos = 0;
            string approot = null;
            string exefilename = "hhc.exe";
            // Stage one: shell "open" commands of the help file types and of the help tools.
            approot = GetSubKeyValue(Microsoft.Win32.Registry.ClassesRoot, @"hhc.file\shell\open\command", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.ClassesRoot, @"hhk.file\shell\open\command", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.ClassesRoot, @"Applications\hhw.exe\shell\open\command", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.ClassesRoot, @"Applications\hhc.exe\shell\open\command", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Classes\Applications\hhw.exe\shell\open\command", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Classes\Applications\hhc.exe\shell\open\command", "");

            if (approot != null)
            {
                // The command is cut before its "%1" placeholder. For example "C:\Tools\hhw.exe"
                // "%1" becomes C:\Tools\hhw.exe after removing quotes and trimming, then
                // C:\Tools\hhc.exe. A value without the placeholder, or with it at position 0,
                // yields nothing.
                pos = approot.IndexOf("%1");
                if (pos > 0)
                {
                    approot = approot.Substring(0, pos);
                    approot = approot.Replace("\"", "").Trim();
                    approot = Path.Combine(Path.GetDirectoryName(approot), exefilename);
                    if (File.Exists(approot)) return approot; else approot = null;
                }
                else
                    approot = null;
            }

            // Stage two: DefaultIcon values of the help file types, written as a path followed by
            // a comma and an index.
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.ClassesRoot, @"hhc.File\DefaultIcon", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.ClassesRoot, @"hhk.File\DefaultIcon", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.ClassesRoot, @"hhp.File\DefaultIcon", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Classes\hhc.File\DefaultIcon", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Classes\hhk.File\DefaultIcon", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Classes\hhp.File\DefaultIcon", "");

            if (approot != null)
            {
                // The value is cut at the first of ",3", ",4" or ",5" found, e.g.
                // C:\Tools\hhw.exe,3 gives C:\Tools\hhc.exe. A value with none of them yields
                // nothing.
                pos = approot.IndexOf(",3");
                if (pos < 1)
                    pos = approot.IndexOf(",4");
                if (pos < 1)
                    pos = approot.IndexOf(",5");
                if (pos > 0)
                {
                    approot = approot.Substring(0, pos);
                    approot = approot.Replace("\"", "").Trim();
                    approot = Path.Combine(Path.GetDirectoryName(approot), exefilename);
                    if (File.Exists(approot)) return approot; else approot = null;
                }
                else
                    approot = null;
            }

            // Stage three: App Paths entries, the default value first, then the Path value; the
            // directory part of the first one found is joined with hhc.exe.
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\hhw.exe", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\hhw.exe", "Path");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\hhc.exe", "");
            if (approot == null)
                approot = GetSubKeyValue(Microsoft.Win32.Registry.LocalMachine, @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\hhc.exe", "Path");

            if (approot != null)
            {
                approot = approot.Replace("\"", "").Trim();
                approot = Path.Combine(Path.GetDirectoryName(approot), exefilename);
                if (File.Exists(approot)) return approot; else approot = null;
            }

            if (approot == null)
            {
                // Stage four: the tool's folder under the ProgramFiles environment variable.
                approot = Path.Combine(Environment.GetEnvironmentVariable("ProgramFiles"), "HTML Help Workshop");
                approot = Path.Combine(approot, exefilename);
                if (File.Exists(approot)) return approot; else approot = null;
            }

            return approot;
        }

        //---------------------------------------------------------------------
        private string AppPath()
        {
            // Folder of the running assembly; CompileHHP expects SBAppLocale.exe there.
            return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
        }

        //---------------------------------------------------------------------
        private void GetHtmlFiles()
        {
            // Does nothing once a list exists, whether it was built earlier or assigned through
            // HtmlFiles.
            if (_htmlFiles != null) return;
            _htmlFiles = new List<string>();

            // Get project files and default page
            string file;
            // Project file entries ending in .htm or .html are taken; AddFileToFilelist drops
            // entries with no file on disk.
            foreach (string s in _hhp.Files)
            {
                file = s;
                if (IsHtmlFile(file))
                    AddFileToFilelist(file);
            }

            AddFileToFilelist(_hhp.Options.DefaultTopic);

            // Get files with jump actions
            foreach (Window win in _hhp.Windows.Values)
            {
                AddFileToFilelist(win.HomeButtonFile);
                AddFileToFilelist(win.Jump1ButtonFile);
                AddFileToFilelist(win.Jump2ButtonFile);
                break;
            }

            // Get files from Contents
            string contentsFile = _hhp.Options.ContentsFile;
            // A contents file name without a folder is resolved against the project folder; a name
            // with a folder is passed on unchanged.
            if (contentsFile != null && Path.GetDirectoryName(contentsFile).Length == 0)
                contentsFile = Path.Combine(Path.GetDirectoryName(_hhp.Filename), contentsFile);
            List<TOCItem> tocItems = HHCParser.ParseHHC(contentsFile);
            foreach (TOCItem toc in tocItems)
            {
                AddFileToFilelist(toc.HtmlFile);
            }

            // Get files from Index
            string indexFile = _hhp.Options.IndexFile;
            if (indexFile != null && Path.GetDirectoryName(indexFile).Length == 0)
                indexFile = Path.Combine(Path.GetDirectoryName(_hhp.Filename), indexFile);
            List<IndexItem> indexItems = HHKParser.ParseHHK(indexFile);
            foreach (IndexItem i in indexItems)
            {
                if (i.Topics != null)
                {
                    foreach (IndexTopic topic in i.Topics)
                        AddFileToFilelist(topic.HtmlFile);
                }
            }

            // Loop througth all files to look for links
            // Create a copy of the list
            string[] filesToScan = new string[_htmlFiles.Count];
            _htmlFiles.CopyTo(filesToScan);
            foreach (string s in filesToScan)
            {
                file = s;
                GetLinksFromFile(file);
            }
        }

        //---------------------------------------------------------------------
        private void GetLinksFromFile(string filename)
        {
            // Hrefs are resolved against the folder of the page that holds them.
            HtmlDocument hfile = Utils.LoadHtmlFile(filename);
            HtmlNodeCollection al = hfile.DocumentNode.SelectNodes("//a[@href]");
            if (al != null)
            {
                string href;
                string fullHref;
                foreach (HtmlNode node in al)
                {
                    href = node.GetAttributeValue("href", string.Empty);
                    fullHref = Utils.FullFilenameFromHref(href, Path.GetDirectoryName(filename));
                    // Recursion only follows targets that were newly added, so each file is
                    // scanned once and link cycles end. Any existing target is added, whatever its
                    // extension.
                    if (AddFileToFilelist(fullHref))
                    {
                        GetLinksFromFile(fullHref);
                    }
                }
            }
        }

        //---------------------------------------------------------------------
        private bool AddFileToFilelist(string filename)
        {
            // Shares the tenth-call yield with GetFiles.
            _counter++;
            if (_counter == 10)
            {
                _counter = 0;
                Application.DoEvents();
            }
            bool result = false;

            if (filename != null)
            {
                if (filename.Length > 0)
                {
                    // A relative name is resolved against the project folder; names starting with
                    // ".." or "\\" are left as they are.
                    if ((!Path.IsPathRooted(filename)) && !filename.StartsWith("..") && !filename.StartsWith(@"\\"))
                        filename = Path.Combine(Path.GetDirectoryName(_hhp.Filename), filename);
                    if (File.Exists(filename))
                    {
                        // Paths are lowercased so that duplicates differing only in case are
                        // stored once, where the file system ignores case (on one that does not,
                        // the lowercased path would name no file, and the path is kept as it is).
                        if (File.Exists(filename.ToLower())) filename = filename.ToLower();
                        if (!_htmlFiles.Contains(filename))
                        {
                            _htmlFiles.Add(filename);
                            result = true;
                        }
                    }
                }
            }

            // True only when an existing file was added for the first time; null, empty, missing
            // or already listed names give false.
            return result;
        }

        //---------------------------------------------------------------------
        private bool IsHtmlFile(string fileExtension)
        {
            // The whole trimmed, lowercased name is tested, e.g. "Page.HTML " matches ".html" and
            // "a.htm" matches ".htm".
            string[] lookFor = new string[2] { ".htm", ".html" };
            List<string> list = new List<string>(lookFor);
            return list.Exists(
                   delegate(string p)
                   {
                       return fileExtension.Trim().ToLower().EndsWith(p.Trim());
                   }
                );
        }

        //---------------------------------------------------------------------
        private void CreateFileList()
        {
            // For a project "C:\Help\manual.hhp" the list is C:\Help\manual_files.txt and the
            // exclusion file C:\Help\manual_files2exclude.txt.
            if (_hhp.Files == null)
                return;

            bool notPartOfCompile = false;
            string fileName = Path.GetFileNameWithoutExtension(_hhp.Filename);
            string path = Path.GetDirectoryName(_hhp.Filename);
            string filename = fileName + "_files.txt";
            string hhpFile = Path.Combine(path, filename);
            string file2excludeFile = Path.Combine(path, fileName + "_files2exclude.txt");

            foreach (string s in _hhp.Files)
            {
                // The list is written only when the project has an #include line naming it, e.g.
                // "#include manual_files.txt", compared without regard to case.
                if (s.ToLower().Trim().StartsWith("#include"))
                {
                    if (s.ToLower().Trim().Contains(filename.ToLower()))
                    {
                        notPartOfCompile = true;
                        break;
                    }
                }
            }

            if (!notPartOfCompile)
            {
                return;
            }

            List<string> file2excludeList = new List<string>();
            if (File.Exists(file2excludeFile))
            {
                // One entry per line, read with the system default encoding. An entry must equal a
                // path in _htmlFiles exactly, with case included, to exclude that page.
                using (StreamReader reader = new StreamReader(file2excludeFile, Encoding.Default))
                {
                    while (!reader.EndOfStream)
                    {
                        file2excludeList.Add(reader.ReadLine());
                    }
                }
            }

            List<string> hhcFiles = new List<string>();
            
            using (StreamWriter writer = new StreamWriter(hhpFile, false, Encoding.UTF8))
            {
                foreach (string file in _htmlFiles)
                {
                    if (file2excludeList.Count == 0 || !file2excludeList.Contains(file))
                    {
                        hhcFiles.Add(file);
                        // Pages are written relative to the project folder; the support files
                        // gathered from these pages follow them in the same list.
                        writer.WriteLine(Utils.GetRelativePath(file, Path.GetDirectoryName(_hhp.Filename)));
                    }
                }
                List<string> supportFiles = new List<string>();
                string fullFilename;
                foreach (string file in hhcFiles)
                {
                    fullFilename = file;
                    GetFiles(fullFilename, ref supportFiles);
                }

                foreach (string file in supportFiles)
                {
                    writer.WriteLine(file);
                }

                writer.Flush();
            }
        }

        //---------------------------------------------------------------------
        private void GetFiles(string htmlfile, ref List<string> fileList)
        {
            _counter++;
            if (_counter == 10)
            {
                _counter = 0;
                Application.DoEvents();
            }

            // Every element with a background, lowsrc, src or href attribute is checked for each
            // of the four names; ParseLink decides which values count.
            HtmlDocument hfile = Utils.LoadHtmlFile(htmlfile);

            HtmlNodeCollection al = hfile.DocumentNode.SelectNodes("//*[@background or @lowsrc or @src or @href]");
            if (al != null)
            {
                
                foreach(HtmlNode node in al)
                {
                    ParseLink(node, "background", ref fileList);
                    ParseLink(node, "href", ref fileList);
                    ParseLink(node, "src", ref fileList);
                    ParseLink(node, "lowsrc", ref fileList);
                }
            }
        }

        //---------------------------------------------------------------------
        private void ParseLink(HtmlNode node, string name, ref List<string> fileList)
        {
            HtmlAttribute attr = node.Attributes[name];
            if (attr == null)
                return;

            // An href counts only on link elements, e.g. a stylesheet; page anchors are left to
            // the page scan.
            if ((name == "href") && (node.Name != "link"))
                return;

            if ((attr.Value == null) || (attr.Value == string.Empty))
                return;

            // Parent-relative values and http, https and ftp addresses are not support files of
            // the project and are skipped.
            if (attr.Value.ToLower().StartsWith("..") ||
                attr.Value.ToLower().StartsWith("http://") ||
                attr.Value.ToLower().StartsWith("ftp://") ||
                attr.Value.ToLower().StartsWith("https://"))
                return;

            // Resolved against the project folder, not the page's folder. It is then made
            // relative, with forward slashes and lowercase, e.g. Images\Logo.PNG becomes
            // images/logo.png. Duplicates are kept once.
            string filename = Utils.FullFilenameFromHref(attr.Value, Path.GetDirectoryName(_hhp.Filename));
            filename = Utils.GetRelativePath(filename, Path.GetDirectoryName(_hhp.Filename));
            filename = filename.Replace(@"\", @"/").ToLower();
            if (!fileList.Contains(filename))
            {
                fileList.Add(filename);
            }
        }
    }
}
