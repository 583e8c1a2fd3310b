/*
 * Gathers static helpers for a Windows Forms help editor: file-name cleaning with user prompts,
 * DotNetBar message and error dialogs, temporary paths and directory copies, HTML loading through
 * HtmlAgilityPack with an encoding fallback, path and href resolution, HTML encoding and lenient
 * parsing of strings. The three file-name validators compare the name with the output of
 * NormalizeFilename. When the two differ, they ask the user through ProposeFileName and apply the
 * answer. GetHtmlFileTitle loads through LoadHtmlFile, and IsChildPath builds on GetRelativePath.
 * ShowErrorMessage can pass the exception text to ShowTextInNotepad, which on Unix writes into a
 * directory from GetTempDirectory. Utils has no fields; ReportError writes static settings of the
 * exception manager.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using HtmlAgilityPack;
using HtmlDocument = HtmlAgilityPack.HtmlDocument;
using System.Xml;
using System.Web;
using Microsoft.Win32;
using BinaryAnalysis.UnidecodeSharp;
using System.Text.RegularExpressions;

namespace lorbetec
{
    public class Utils
    {
        /// <summary>
        /// Make a filename clean
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public static string NormalizeFilename(string fileName)
        {
            // Transliterates to ASCII first, then trims and strips characters the platform forbids
            // in names and paths. Spaces become underscores, and finally every character that is
            // not an ASCII letter, digit or underscore is dropped, so the result contains only
            // [A-Za-z0-9_]. Example: "  my file (1)" becomes "my_file_1". An input made only of
            // punctuation yields an empty string.
            fileName = Unidecoder.Unidecode(fileName);
            fileName = fileName.Trim();
            // Both invalid sets are joined into one string and escaped below, so characters such
            // as '\\' are matched literally inside the character class.
            string invalidCharsRemoved = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());

            System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex(
               string.Format("[{0}]", System.Text.RegularExpressions.Regex.Escape(invalidCharsRemoved)));

            fileName = r.Replace(fileName, "");

            fileName = fileName.Replace(' ', '_');
            fileName = ReplaceAllNonAlphaNumericCharacters(fileName, "_");

            return fileName;
        }

        /// <summary>
        /// Removes, rather than replaces, every character outside ASCII letters and digits: "a-b c"
        /// becomes "abc".
        /// </summary>
        public static string ReplaceAllNonAlphaNumericCharacters(string stringToCleanUp)
        {
            return System.Text.RegularExpressions.Regex.Replace(stringToCleanUp, "[^a-zA-Z0-9]", string.Empty);
        }

        /// <summary>
        /// The extra characters are placed unescaped inside the regex character class, so callers
        /// pass characters that are literal there, as NormalizeFilename does with "_". Null counts
        /// as no extra characters.
        /// </summary>
        public static string ReplaceAllNonAlphaNumericCharacters(string stringToCleanUp, string acceptableNonAlphaNumericCharacters)
        {
            if (acceptableNonAlphaNumericCharacters == null)
                acceptableNonAlphaNumericCharacters = string.Empty;
            return System.Text.RegularExpressions.Regex.Replace(stringToCleanUp, "[^a-zA-Z0-9" + acceptableNonAlphaNumericCharacters + "]", string.Empty);
        }

        /// <summary>
        /// Validate a full filename and correct the textbox text if neccessary.
        /// </summary>
        /// <param name="validatedTextBox"></param>
        /// <returns>True if the filename is ok, false otherwise</returns>
        public static bool ValidateFullFileName(TextBox validatedTextBox)
        {
            // Only the name part, without directory and extension, is checked. The result is false
            // whenever normalizing changed it, even if the user accepts the proposal and the text
            // box is rewritten. A cancelled or empty prompt leaves the text box as it was.
            // Example: "C:\docs\my page.htm" prompts with "my_page.htm" and, on acceptance,
            // becomes "C:\docs\my_page.htm".
            bool result = true;

            string directoryName = Path.GetDirectoryName(validatedTextBox.Text);
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(validatedTextBox.Text);
            string originalExtension = Path.GetExtension(validatedTextBox.Text);
            string normalizedFilename = NormalizeFilename(fileNameWithoutExtension);

            if (!normalizedFilename.Equals(fileNameWithoutExtension))
            {
                // wrong chars used 

                result = false;
                normalizedFilename = ProposeFileName(fileNameWithoutExtension + originalExtension, normalizedFilename + originalExtension);

                if (normalizedFilename.Length > 0)
                {
                    // The directory part is kept; the user's answer replaces only the file name.
                    validatedTextBox.Text = Path.Combine(directoryName, normalizedFilename);
                }

            }

            return result;
        }

        /// <summary>
        /// Validate a filename (no path) and correct the textbox text if neccessary.
        /// </summary>
        /// <param name="validatedTextBox"></param>
        public static bool ValidateFileName(TextBox validatedTextBox)
        {
            // Same check as ValidateFullFileName but for a bare name. An accepted answer replaces
            // the whole text box text, so any directory part typed by the user is dropped.
            bool result = true;

            // The name without its extension is normalized here, so the dot of the extension is
            // kept out of the comparison.
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(validatedTextBox.Text);
            string originalExtension = Path.GetExtension(validatedTextBox.Text);
            string normalizedFilename = NormalizeFilename(fileNameWithoutExtension);

            if (!normalizedFilename.Equals(fileNameWithoutExtension))
            {
                result = false;

                // The extension is appended to the normalized name, so "a b.htm" is proposed as
                // "a_b.htm".
                normalizedFilename = ProposeFileName(fileNameWithoutExtension + originalExtension, normalizedFilename + originalExtension);

                if (normalizedFilename.Length > 0)
                {
                    validatedTextBox.Text = normalizedFilename;
                }

            }

            return result;
        }

        public static string ValidFileName(string inputFileName)
        {
            // An empty input is returned as it is, without any prompt.
            if (inputFileName.Length == 0) return inputFileName;

            string invalidCharsRemoved = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());

            System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex(
               string.Format("[{0}]", System.Text.RegularExpressions.Regex.Escape(invalidCharsRemoved)));

            string directoryName = Path.GetDirectoryName(inputFileName);
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(inputFileName);

            fileNameWithoutExtension = r.Replace(fileNameWithoutExtension, "");

            string originalExtension = Path.GetExtension(inputFileName);
            string normalizedFilename = NormalizeFilename(fileNameWithoutExtension);
            string result = inputFileName;

            if (!normalizedFilename.Equals(fileNameWithoutExtension))
            {
                normalizedFilename = ProposeFileName(fileNameWithoutExtension + originalExtension, normalizedFilename + originalExtension);

                if (normalizedFilename.Length > 0)
                {
                    result = Path.Combine(directoryName, normalizedFilename);
                    // The combined result goes through ValidFileName again, so the user's own
                    // answer is checked and may prompt once more. The recursion stops when an
                    // answer needs no change or the prompt is cancelled.
                    result = ValidFileName(result); // just to be sure
                }
                else
                {
                    // A cancelled or empty prompt yields an empty string, not the input.
                    result = string.Empty;
                }

            }

            return result;
        }

        /// <summary>
        /// Lists each character of the original name that occurs nowhere in the proposal, once and
        /// comma-separated, showing a space as "[space]". It then lets the user confirm or edit the
        /// proposal in an InputBox. Example: "a b&amp;c.htm" against "a_b_c.htm" lists
        /// "[space],&amp;". A character removed in one place but still present elsewhere in the
        /// proposal is not listed. A null answer becomes an empty string, which the callers treat
        /// as cancel.
        /// </summary>
        private static string ProposeFileName(string originalFileName, string proposedFileName)
        {
            string title = "Filename not usable in Help";
            string defaultAnswer = "Proposed name";
            string proposal = "The following characters in %1 are not usable in the filename in Help: <br/> <font color=\"Red\" size=\"+1\">%2</font>";
            string unwantedChars = string.Empty;

            char[] chArray;
            chArray = originalFileName.ToCharArray();

            foreach (char c in chArray)
            {
                string oneChar = c.ToString();

                if (!proposedFileName.Contains(oneChar))
                {
                    if (oneChar == " ")
                        oneChar = "[space]";

                    if (!unwantedChars.Contains(oneChar))
                    {
                        if (unwantedChars.Length == 0)
                        {
                            unwantedChars += oneChar;
                        }
                        else
                        {
                            unwantedChars = unwantedChars + "," + oneChar;
                        }
                    }
                }
            }

            // %1 and %2 are plain text placeholders inside the HTML-formatted message.
            proposal = proposal.Replace("%1", originalFileName);
            proposal = proposal.Replace("%2", unwantedChars);
            string answer = InputBox.Show(proposal, title, proposedFileName, defaultAnswer, InputBoxIcon.Exclamation);
            if (answer == null) answer = string.Empty;
            return answer;
        }

        public static int Val(string inputText)
        {
            // Parses the whole text as an int when possible, keeping its sign. Otherwise it takes
            // the first run of digits, so "abc12def34" gives 12 and "x-5" gives 5. Text without
            // digits gives 0. A digit run too large for an int makes int.Parse throw
            // OverflowException.
            int result = 0;

            if (!int.TryParse(inputText, out result))
            {
                string s = string.Empty;

                MatchCollection mColl = System.Text.RegularExpressions.Regex.Matches(inputText, @"\d+");
                if (mColl.Count > 0)
                {
                    s = mColl[0].ToString();
                }
                if (s.Length > 0)
                {
                    result = int.Parse(s);
                }
            }
            return result;
        }

        public static eTaskDialogResult ShowErrorMessage(Exception theException, string ProcedureName)
        {

            string message = string.Empty;

            // This command is passed as the dialog's check box; its Checked state is read only
            // after the modal dialog has closed.
            Command showDetails = new Command();
            showDetails.Text = "Show details in Notepad";

            // The visible text holds the procedure name, the exception message and its Source; the
            // stack trace appears only in the Notepad details.
            message = "Error in ";
            message += ProcedureName;
            message += "\r\n";
            message += theException.Message;
            message += "\r\n\r\nSource: ";
            message += theException.Source;

            TaskDialogInfo td = new TaskDialogInfo("Help Editor", eTaskDialogIcon.Error, "Error in Help Editor", message,
                                                        eTaskDialogButton.Ok, eTaskDialogBackgroundColor.Default, null, null, showDetails, null, null);

            eTaskDialogResult result = TaskDialog.Show(td);

            // ToString() of the exception includes its type, message, stack trace and any inner
            // exceptions.
            if (showDetails.Checked)
            {
                ShowTextInNotepad(theException.ToString());
            }

            return result;
        }

        /// <summary>
        /// Shows an information dialog with a single OK button, the fixed "Help Editor" caption and
        /// no header.
        /// </summary>
        public static eTaskDialogResult ShowMessage(string message)
        {
            TaskDialogInfo td = new TaskDialogInfo("Help Editor", eTaskDialogIcon.Information, string.Empty, message,
                                                        eTaskDialogButton.Ok);

            eTaskDialogResult result = TaskDialog.Show(td);

            return result;
        }

        public static eTaskDialogResult ShowMessage(string message, eTaskDialogIcon icon, string title, string header, eTaskDialogButton button)
        {

            // A null or empty title falls back to "Help Editor"; icon, header and buttons are
            // passed through unchanged.
            if (title == null || title.Length == 0)
            {
                title = "Help Editor";
            }

            TaskDialogInfo td = new TaskDialogInfo(title, icon, header, message, button);

            eTaskDialogResult result = TaskDialog.Show(td);

            return result;
        }

        /// <summary>
        /// Same defaulting as the overload above, but the dialog is shown with the given window as
        /// its owner.
        /// </summary>
        public static eTaskDialogResult ShowMessage(IWin32Window owner, string message, eTaskDialogIcon icon, string title, string header, eTaskDialogButton button)
        {

            if (title == null || title.Length == 0)
            {
                title = "Help Editor";
            }

            TaskDialogInfo td = new TaskDialogInfo(title, icon, header, message, button);
            eTaskDialogResult result = TaskDialog.Show(owner, td);

            return result;
        }

        public static void ShowTextInNotepad(string textOut)
        {
            // Mono cannot start Notepad: on Unix the text goes into a temporary .txt file that the
            // desktop's opener (xdg-open) takes.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
            {
                // GetTempDirectory creates a fresh directory on every call, so repeated calls
                // never overwrite an earlier Details.txt; the file is left in place afterwards.
                string textFile = Path.Combine(GetTempDirectory(), "Details.txt");
                File.WriteAllText(textFile, textOut);
                System.Diagnostics.Process.Start("xdg-open", "\"" + textFile + "\"");
                return;
            }
            System.Diagnostics.Process myProc = new System.Diagnostics.Process();
            // With UseShellExecute off, notepad.exe is started directly as a process, located
            // through the usual executable search.
            System.Diagnostics.ProcessStartInfo start = new System.Diagnostics.ProcessStartInfo("notepad.exe");
            start.UseShellExecute = false;
            myProc.StartInfo = start;
            myProc.Start();
            // The text is typed into the window that has focus. Typing starts only after Notepad
            // is idle, or has waited at most 5 seconds, so keys are not lost. SendKeys treats
            // characters such as '+', '^', '%', '~' and braces as commands, so they are enclosed
            // in braces to be typed literally.
            myProc.WaitForInputIdle(5000);
            // If Notepad does not report a responding window, it stays open without any text.
            // Example of the escaping below: "a+b" is sent as "a{+}b".
            if (myProc.Responding)
            {
                SendKeys.SendWait(Regex.Replace(textOut, @"[+^%~(){}\[\]]", "{$0}"));
            }
        }

        public static string GetTempDirectory()
        {
            // Draws random names under the system temp path until one is unused, then creates that
            // directory and returns its full path. Removing it is up to the caller.
            string tempDirectory;
            do
            {
                tempDirectory = Path.Combine(System.IO.Path.GetTempPath(), Path.GetRandomFileName());
            } while (Directory.Exists(tempDirectory));

            Directory.CreateDirectory(tempDirectory);
            return tempDirectory;
        }

        public static string GetTempFile()
        {
            // Uses the same search for a free name, but nothing is created; the returned path was
            // only free at the time of the check.
            string tempFile;
            do
            {
                tempFile = Path.Combine(System.IO.Path.GetTempPath(), Path.GetRandomFileName());
            } while (File.Exists(tempFile));
            return tempFile;
        }

        public static void CopyDirectory(DirectoryInfo source, DirectoryInfo destination, bool includeHiddenFiles)
        {

            // Copies the files first, then recurses into each subdirectory, creating destination
            // directories as needed and overwriting files with the same name. Only files are
            // filtered by the Hidden attribute; hidden subdirectories are still traversed and
            // copied. Destination files that are absent from the source are left untouched.
            if (!destination.Exists)
            {
                destination.Create();
            }

            // Copy all files.
            FileInfo[] files = source.GetFiles();
            foreach (FileInfo file in files)
            {
                bool copyFile = true;
                if ((file.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
                {
                    copyFile = includeHiddenFiles;
                }

                if (copyFile)
                {
                    file.CopyTo(Path.Combine(destination.FullName, file.Name), true);
                }
                // DoEvents after each file and each directory lets the UI process messages during
                // a long copy, so UI event handlers can run in the middle of it.
                Application.DoEvents();
            }

            // Process subdirectories.
            DirectoryInfo[] dirs = source.GetDirectories();
            foreach (DirectoryInfo dir in dirs)
            {
                // Get destination directory.
                string destinationDir = Path.Combine(destination.FullName, dir.Name);

                // Call CopyDirectory() recursively.
                CopyDirectory(dir, new DirectoryInfo(destinationDir), includeHiddenFiles);
                Application.DoEvents();
            }
        }

        public static void ErrorRaise()
        {
            // Throws a DivideByZeroException with a fixed message and passes it straight to
            // ShowErrorMessage. Calling it therefore shows the error dialog with a real exception
            // and stack trace.
            try
            {
                throw new System.DivideByZeroException("some message");
            }
            catch (System.Exception theException)
            {
                ShowErrorMessage(theException, "ErrorRaise");
            }

        }

        /// <summary>
        /// Load Html file using HtmlAgilityPack
        /// </summary>
        /// <param name="filename"></param>
        public static HtmlDocument LoadHtmlFile(string filename, ref Encoding encoding)
        {
            // Loads with HtmlAgilityPack's detection and reports the encoding used through the ref
            // parameter. A detected UTF-16 (Encoding.Unicode) result is double-checked: if the
            // whole file, read as UTF-16, does not contain "html" in any letter case, the document
            // is reloaded as UTF-8. Unlike the overload without an encoding, this one does not
            // check first that the file exists.
            bool OkEncodingAndLoad = true;
            HtmlAgilityPack.HtmlDocument hdoc = new HtmlDocument();

            try
            {
                hdoc.DetectEncodingAndLoad(filename);
            }
            catch
            {
                OkEncodingAndLoad = false;
            }

            if (OkEncodingAndLoad)
            {
                encoding = hdoc.Encoding;

                if (encoding == Encoding.Unicode)
                {
                    bool containsHTML = false;

                    using (StreamReader sr = new StreamReader(filename, Encoding.Unicode))
                    {
                        string content = sr.ReadToEnd();
                        containsHTML = content.ToLower().Contains("html");
                    }

                    if (!containsHTML) // then the file could not have been a Unicode and detection failed probably
                    {
                        hdoc.Load(filename, Encoding.UTF8);
                        encoding = Encoding.UTF8;
                    }
                }
            }
            else
            {
                // When detection throws, the file is loaded as UTF-8 with meta charset reading
                // switched off, as in the overload without an encoding.
                hdoc.OptionReadEncoding = false;
                hdoc.Load(filename, Encoding.UTF8);
                encoding = Encoding.UTF8;
            }

            return hdoc;
        }


        public static HtmlDocument LoadHtmlFile(string filename)
        {
            // A missing file returns null instead of being loaded; the encoding logic below
            // matches the ref overload, but the chosen encoding is not reported.
            if (!File.Exists(filename)) return null;

            bool OkEncodingAndLoad = true;
            HtmlAgilityPack.HtmlDocument hdoc = new HtmlDocument();

            try
            {
                hdoc.DetectEncodingAndLoad(filename);
            }
            catch
            {
                OkEncodingAndLoad = false;
            }

            if (OkEncodingAndLoad)
            {
                Encoding encoding = hdoc.Encoding;

                if (encoding == Encoding.Unicode)
                {
                    bool containsHTML = false;

                    using (StreamReader sr = new StreamReader(filename, Encoding.Unicode))
                    {
                        string content = sr.ReadToEnd();
                        containsHTML = content.ToLower().Contains("html");
                    }

                    if (!containsHTML) // then the file could not have been a Unicode and detection failed probably
                    {
                        encoding = Encoding.UTF8;
                        hdoc.Load(filename, encoding);
                    }
                }
            }
            else
            {
                hdoc.OptionReadEncoding = false;
                hdoc.Load(filename, Encoding.UTF8);
            }

            return hdoc;
        }

        /// <summary>
        /// Gives relative url.
        /// </summary>
        /// <param name="absolutePath"></param>
        /// <param name="baseDirectoty"></param>
        /// <returns></returns>
        public static string GetRelativePath(string absolutePath, string baseDirectoty)
        {
            // Both paths become file URIs, and MakeRelativeUri gives the relative form. That form
            // is unescaped, so "%20" becomes a space, and switched to the platform separator.
            // Example on Windows: with base "C:\help", "C:\help\topics\a.htm" gives "topics\a.htm"
            // and "C:\other\a.htm" gives "..\other\a.htm". Any exception, such as a relative
            // absolutePath, returns absolutePath unchanged.
            try
            {
                string relativePathUrl = string.Empty;

                Uri newAbsoluteUrl = new Uri(absolutePath);

                // Without the trailing separator, the base URI's last segment counts as a file, so
                // base "C:\help" would relate "C:\help\a.htm" as "help\a.htm" instead of "a.htm".
                if (!baseDirectoty.EndsWith(Path.DirectorySeparatorChar.ToString()))
                {
                    baseDirectoty += Path.DirectorySeparatorChar.ToString();
                }

                Uri baseUri = new Uri(baseDirectoty);

                Uri relativeUri = baseUri.MakeRelativeUri(newAbsoluteUrl);

                relativePathUrl = Uri.UnescapeDataString(relativeUri.ToString()).Replace("/", Path.DirectorySeparatorChar.ToString());

                return relativePathUrl;
            }
            catch
            {
                return absolutePath;
            }
        }

        /// <summary>
        /// Determines if the specified path name is a child of another path name.
        /// </summary>
        /// <param name="absolutePath">Path name.</param>
        /// <param name="baseDirectoty">The path name that the function compares against the supplied path name.</param>
        /// <returns>true if absolutePath is a child of basePath;
        /// otherwise, false.
        /// </returns>
        public static bool IsChildPath(string absolutePath, string baseDirectoty)
        {

            if (absolutePath == null) return false;
            if (baseDirectoty == null) return false;
            // The base must be an existing directory; otherwise the result is false before any
            // path comparison.
            if (!Directory.Exists(baseDirectoty)) return false;

            string relativePath = GetRelativePath(absolutePath, baseDirectoty);

            // Rejects a relative form that climbs out of the base (".."), is a UNC path, or is a
            // whole file URI, which MakeRelativeUri returns for another drive. It also rejects one
            // that is still rooted, which is what GetRelativePath returns after a failure.
            // Example: with base "C:\help", "C:\help\img\a.png" gives true and "D:\a.htm" gives
            // false.
            if (relativePath.StartsWith("..") || relativePath.StartsWith("\\\\") || relativePath.StartsWith("file:\\\\") || Path.IsPathRooted(relativePath))
            {
                return false;
            }

            return true;
        }


        /// <summary>
        /// Splits a string at capital letters and returns a new string with spaces inserted.
        /// </summary> 
        /// <returns></returns>
        public static string SplitTextAtCaseChange(string input)
        {
            // Regex.Split with a capturing group keeps the matched words in its output between the
            // leftover pieces. Blank pieces are dropped and the rest joined with single spaces.
            // Example: "HelpEditorV2" gives "Help Editor V 2", and "HTML" gives "H T M L".
            string pattern = "([a-z]+|[A-Z][a-z]*)";
            string result = string.Empty;
            string[] words = System.Text.RegularExpressions.Regex.Split(input, pattern);

            foreach (string word in words)
            {
                if (word.Trim().Length > 0)
                {
                    if (result.Length > 0)
                    {
                        result += " ";
                    }
                    result += word.Trim();
                }
            }
            return result;
        }

        /// <summary>
        /// Full path from a href file link. Works with relative paths.
        /// </summary>
        /// <param name="hreflink"></param>
        /// <param name="basePath"></param>
        public static string FullFilenameFromHref(string hreflink, string basePath, ref string bookmark)
        {
            string result = string.Empty;

            // Only the text between the first and the second '#' becomes the bookmark; without any
            // '#', the caller's bookmark keeps its value. The full href then goes to the overload,
            // which strips the fragment.
            if (hreflink.Contains("#"))
            {
                bookmark = hreflink.Split('#')[1];
            }

            return FullFilenameFromHref(hreflink, basePath);
        }

        /// <summary>
        /// Full path from a href file link. Works with relative paths.
        /// </summary>
        /// <param name="hreflink"></param>
        /// <param name="basePath"></param>
        public static string FullFilenameFromHref(string hreflink, string basePath)
        {
            bool error = false;
            string fileName = string.Empty;

            // Everything from the first '#' on is dropped, so "page.htm#top" resolves "page.htm"
            // and a bare "#top" returns an empty string.
            if (hreflink.Contains("#"))
            {
                hreflink = hreflink.Split('#')[0];
            }

            if (hreflink.Length == 0) return string.Empty;

            try
            {
                // The dummy "any" segment makes basePath act as a directory when the href is
                // resolved against it. Example: base "C:\help" with "../img/a.png" gives
                // "C:\img\a.png". An absolute href ignores the base.
                basePath = Path.Combine(basePath, "any");
                Uri b = new Uri(basePath);
                Uri r = new Uri(b, hreflink);

                // A non-file result, such as an http link, returns an empty string rather than a
                // path.
                if (r.IsFile)
                {
                    fileName = r.LocalPath;
                }
                else
                {
                    return string.Empty;
                }
            }
            catch
            {
                error = true;
            }

            // When building the URIs threw, the href is tried alone as an absolute URI, and an
            // empty string is returned if that fails too. LocalPath unescapes, so "%20" becomes a
            // space.
            if (error)
            {
                try
                {
                    Uri r = new Uri(hreflink);
                    fileName = r.LocalPath;
                }
                catch
                {
                    return string.Empty;
                }
            }

            return fileName;
        }

        /// <summary>
        /// Check whether the file has an html extension
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static bool IsHtmlFile(string file)
        {
            // The lower-cased extension is compared with each entry, so "A.HTM" matches; a name
            // without an extension yields "" and no match.
            string fileExtension = Path.GetExtension(file);
            string[] exts = { ".htm", ".html" };
            return new List<string>(exts).Exists((p) => p.Trim() == fileExtension.ToLower());
        }

        public static bool IsImageFile(string file)
        {
            string fileExtension = Path.GetExtension(file);
            // Same matching for image types; extensions such as ".jpe" or ".tif" are not listed
            // and give false.
            string[] exts = { ".bmp", ".jpeg", ".jpg", ".png", ".ico", ".gif" };
            return new List<string>(exts).Exists((p) => p.Trim() == fileExtension.ToLower());
        }


        /// <summary>
        /// Get the title from a Html file
        /// </summary>
        public static string GetHtmlFileTitle(FileInfo htmlFile)
        {
            // Takes the first h1 with any inner text, otherwise the first title element, otherwise
            // the file name without extension. A missing file also gives that file name. An h1
            // holding only whitespace counts as non-empty and is used.
            string title = string.Empty;

            if (htmlFile.Exists)
            {
                HtmlAgilityPack.HtmlDocument hdoc = LoadHtmlFile(htmlFile.FullName);

                HtmlAgilityPack.HtmlNode tNode = hdoc.DocumentNode.SelectSingleNode("//h1");

                if (tNode == null || tNode.InnerText == string.Empty)
                {
                    tNode = hdoc.DocumentNode.SelectSingleNode("//title");
                }

                if (tNode != null)
                {
                    title = tNode.InnerText;
                }
            }

            if (title.Length == 0) title = Path.GetFileNameWithoutExtension(htmlFile.FullName);
            // InnerText keeps entities such as "&amp;", so the result is decoded to plain text.
            title = HttpUtility.HtmlDecode(title);
            return title;
        }

        /// <summary>
        /// Get the title from a Html file
        /// </summary>
        public static string GetHtmlFileTitle(string htmlFileContent)
        {
            // Uses the same h1-then-title choice on markup held in memory, but without a file-name
            // fallback, so markup lacking both elements gives an empty string.
            string title = string.Empty;

            HtmlAgilityPack.HtmlDocument hdoc = new HtmlDocument();
            hdoc.LoadHtml(htmlFileContent);
            HtmlAgilityPack.HtmlNode tNode = hdoc.DocumentNode.SelectSingleNode("//h1");

            if (tNode == null || tNode.InnerText == string.Empty)
            {
                tNode = hdoc.DocumentNode.SelectSingleNode("//title");
            }

            if (tNode != null)
            {
                title = tNode.InnerText;
            }

            title = HttpUtility.HtmlDecode(title);
            return title;
        }

        /// <summary>
        /// Return Html file encoding
        /// </summary>
        /// <param name="htmlContent"></param>
        public static string GetCharset(string htmlContent)
        {
            // Returns the WebName of whatever encoding HtmlAgilityPack reports for markup loaded
            // from a string, such as "utf-8". If anything throws, including a null encoding, the
            // result is null.
            string result = null;

            try
            {
                HtmlAgilityPack.HtmlDocument hdoc = new HtmlDocument();
                hdoc.LoadHtml(htmlContent);
                result = hdoc.Encoding.WebName;

            }
            catch (Exception exc)
            {
            }

            return result;
        }


        public static Encoding GetEncoding(string htmlContent)
        {
            // Any exception gives UTF-8; otherwise the result is whatever encoding HtmlAgilityPack
            // reports for the loaded string.
            Encoding result = System.Text.Encoding.UTF8;

            try
            {
                HtmlAgilityPack.HtmlDocument hdoc = new HtmlDocument();
                hdoc.LoadHtml(htmlContent);

                result = hdoc.Encoding;

            }
            catch (Exception exc)
            {
                result = Encoding.UTF8;
            }

            return result;
        }

        public static Encoding GetEncoding(FileInfo htmlFile)
        {
            // The file is read with encoding detection switched on; a missing or unreadable file
            // falls back to UTF-8 through the catch.
            Encoding result = System.Text.Encoding.UTF8;
            try
            {
                HtmlAgilityPack.HtmlDocument hdoc = new HtmlDocument();
                hdoc.DetectEncodingAndLoad(htmlFile.FullName, true);

                result = hdoc.Encoding;

            }
            catch (Exception exc)
            {
                result = Encoding.UTF8;
            }

            return result;
        }

        /// <summary>
        /// Create exception error report
        /// </summary>
        /// <param name="ex"></param>
        /// <param name="whatHappened"></param>
        /// <param name="whatUserCanDo"></param>
        /// <param name="howUserAffected"></param>
        public static void ReportError(Exception ex, string whatHappened, string whatUserCanDo, string howUserAffected, string extraInfo)
        {

            // These settings are static on ExceptionManager.UnhandledExceptionManager, so they
            // persist for later reports. DisplayDialog is always switched on. ExtraInfo is written
            // only for non-empty text, so a null or empty extraInfo leaves an earlier value in
            // place.
            ExceptionManager.UnhandledExceptionManager.DisplayDialog = true;
            if (extraInfo != null && extraInfo.Length != 0)
                ExceptionManager.UnhandledExceptionManager.ExtraInfo = extraInfo;
            ExceptionManager.UnhandledExceptionManager.ExceptionHandler(ex, whatHappened, howUserAffected, whatUserCanDo);
        }

        /// <summary>
        /// Html encode
        /// </summary>
        public static string HtmlEncode(string text)
        {

            // The decode step keeps already encoded text from being encoded twice: "a &amp; b" and
            // "a & b" both end as "a &amp; b". If any step throws, text is returned as far as it
            // got.
            try
            {
                // first HTML decode for not encoding encoded stings
                text = HttpUtility.HtmlDecode(text);
                // Now encode using .NET encoding
                text = HttpUtility.HtmlEncode(text);
                // custom encode
                text = CustomEncode(text);
            }
            catch
            {
                // do nothing
            }
            return text;
        }

        private static string CustomEncode(string text)
        {
            // Char.IsLetterOrDigit is Unicode-aware, so non-ASCII letters that HtmlEncode left
            // alone, such as Cyrillic ones, are kept as they are.
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // '&', '#' and ';' are kept so the entities just produced stay intact. Any other
            // non-alphanumeric character becomes a decimal reference, so "-" becomes "&#45;".
            char[] extraSignsToAccept = { '&', '#', ';', ' ', '_', '.', '\\' };
            List<char> acceptables = new List<char>(extraSignsToAccept);
            foreach (char ch in text)
            {
                if (Char.IsLetterOrDigit(ch) || acceptables.Contains(ch))
                {
                    sb.Append(ch);
                }
                else
                {
                    sb.Append("&#");
                    sb.Append(((int)ch).ToString());
                    sb.Append(";");
                }
            }
            return sb.ToString();
        }

        public static string ReplaceIllegalCharsFromFileName(string fileName, string replacement)
        {
            if (replacement == null) replacement = string.Empty;
            // Only characters invalid in file names are matched, not path-only ones. Each one is
            // replaced by replacement, and a null replacement removes them. Example on Windows:
            // "a:b?.txt" with "_" gives "a_b_.txt". Separators are invalid in names, so a full
            // path loses them too.
            string regex = string.Format("[{0}]", Regex.Escape(new string(Path.GetInvalidFileNameChars())));
            Regex _checkForIllegalChar =
                  new Regex(regex, RegexOptions.Compiled | RegexOptions.Singleline | RegexOptions.CultureInvariant);

            return _checkForIllegalChar.Replace(fileName, replacement);
        }


        /// <summary>
        /// Open an existing html File
        /// </summary>
        public static string OpenExistingHtmlFile(string basePath)
        {
            string result = string.Empty;
            // Returns the chosen path, or an empty string when the dialog is cancelled.
            // InitialDirectory is set only when basePath exists; otherwise the dialog picks its
            // own start folder.
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.DefaultExt = "htm";
                dlg.Title = "Open File";
                dlg.AddExtension = true;
                dlg.Filter = "Html files (*.html,*.htm)|*.html;*htm|All files (*.*)|*.*";
                dlg.FilterIndex = 1;
                dlg.RestoreDirectory = true; 

                if (basePath != null)
                {
                    if (Directory.Exists(basePath))
                        dlg.InitialDirectory = basePath;
                }

                // put handler for the extra validation of the filename here
                dlg.FileOk += new CancelEventHandler(OnFileOpenOK);


                // The FileOk handler runs before ShowDialog returns and can keep the dialog open,
                // so a prohibited name never reaches this point.
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // guaranteed to exist
                    if (File.Exists(dlg.FileName))
                    {
                        result = dlg.FileName;
                    }
                }
            }
            
            return result;
        }

        private static void OnFileOpenOK(object sender, CancelEventArgs e)
        {
            // Setting Cancel keeps the dialog open after the message from IsProhibitedFile, so the
            // user can pick another file.
            OpenFileDialog dialog = (OpenFileDialog)sender;
            string filename = dialog.FileName;
            e.Cancel = IsProhibitedFile(filename); ;
        }

        public static bool IsProhibitedFile(string fileName)
        {
            // Only the lower-cased file name is compared, so "C:\x\Help.HTM" is rejected too. The
            // error message is shown as a side effect of every true result, also when called
            // outside the dialog.
            List<string> prohibedHtmlfileNames = new List<string>(new string[] { @"help.htm"});
            fileName = Path.GetFileName(fileName.ToLower());
            if (prohibedHtmlfileNames.Contains(fileName))
            {
                Utils.ShowMessage(fileName + " can not be used as topic page.", eTaskDialogIcon.Error, "Help Editor", "HTML Page not accepted", eTaskDialogButton.Ok);
                return true;
            }
            return false;
        }

        public static void AddTextToFile(string filename, string textToAdd, Encoding encoding)
        {
            // Nothing is written, and no error raised, when filename is null or its directory does
            // not exist. A bare name such as "a.txt" has an empty directory part and is skipped as
            // well. Otherwise the text is appended, creating the file if needed, and a byte order
            // mark is written only when the file starts empty.
            if (filename == null) return;
            if (!Directory.Exists(Path.GetDirectoryName(filename))) return;

            using (StreamWriter sw = new StreamWriter(filename, true, encoding))
            {
                sw.Write(textToAdd);
                sw.Flush();
                sw.Close();
            }
        }

        public static bool IsBoolean(string value)
        {
            // True only for text that Boolean.TryParse accepts, "true" or "false" in any letter
            // case with surrounding whitespace; "1" and "yes" give false.
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }
            bool blResult;
            return Boolean.TryParse(value, out blResult);
        }

        public static bool ToBoolean(string value)
        {
            // Unrecognised text converts to false, so false is also the answer for invalid input.
            if (IsBoolean(value))
            {
                return Boolean.Parse(value);
            }
            else
            {
                return false;
            }
        }


        public static bool IsInteger(string value)
        {
            // Accepts what int.TryParse accepts with the current culture, such as " -12 "; "12abc"
            // and values beyond the int range are rejected.
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }
            int intResult;
            return int.TryParse(value, out intResult);
        }

        public static int ToInteger(string value)
        {
            // Unlike Val, which reads "12abc" as 12, this returns 0 for anything that is not a
            // whole integer.
            if (IsInteger(value))
            {
                return int.Parse(value);
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Return attribute value if available; empty string if not
        /// </summary>
        /// <param name="xmlAtt"></param>
        /// <returns></returns>
        public static string GetXmlAttributeValue(XmlAttribute xmlAtt)
        {
            // The value is HTML-decoded on read, so a Value of "R&amp;D" comes back as "R&D". A
            // missing attribute gives an empty string.
            if (xmlAtt == null)
            {
                return String.Empty;
            }
            else
            {
                return HttpUtility.HtmlDecode(xmlAtt.Value);
            }
        }

        /// <summary>
        /// The user's Application
        /// Checks HKEY_CLASSES_ROOT\HTTP\shell\open\command, extracts the default program for http files from there normalises it to remove trailing stuff
        /// </summary>
        /// <returns>String representing path to users HTML browser // e.g. "C:\Program Files\Mozilla Firefox\firefox.exe"</returns>
        public static string DefaultBrowser()
        {
            // Reads the key's default value, lower-cases it and drops the quotes. When the value
            // does not end in "exe", everything after the last ".exe" is cut. Example:
            // "\"C:\Apps\B\b.exe\" -url \"%1\"" becomes "c:\apps\b\b.exe". Exceptions are not
            // caught; the finally block only closes the key.
            string result = string.Empty;
            Microsoft.Win32.RegistryKey rk = null;
            try
            {
                rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("HTTP\\shell\\open\\command", false);

                result = rk.GetValue(null).ToString().ToLower().Replace("\"", "");
                if (!result.EndsWith("exe"))
                {
                    result = result.Substring(0, result.LastIndexOf(".exe") + 4);
                }
            }
            finally
            {
                if (rk != null) rk.Close();
            }
            return result;
        }

        public static string SplitCamelCase(string text)
        {
            // Inserts a space only where a lowercase ASCII letter is followed by an uppercase one.
            // "helpEditor" gives "help Editor", while "HTMLPage" stays unchanged, unlike
            // SplitTextAtCaseChange.
            return Regex.Replace(text, "([a-z])([A-Z])", "$1 $2");
        }

        /// <summary>
        /// Remove single &symbol in a String
        /// </summary> 
        /// <returns></returns>
        public static string ReplaceSingleAmpersand(string stringToCleanUp)
        {
            // Example: "R&&D" gives "R&D", and "A&B" gives "AB".
            return ReplaceSingleSymbol(stringToCleanUp, "&");
        }

        /// <summary>
        /// Remove single symbol in a String
        /// </summary> 
        /// <returns></returns>
        public static string ReplaceSingleSymbol(string stringToCleanUp, string symbol)
        {
            // Each occurrence of the symbol is kept only when the next character is the same
            // symbol, so a run of n symbols keeps n - 1: "a&&b&c" gives "a&bc". Because the symbol
            // is compared with one-character substrings, a longer symbol never matches and every
            // character is kept. A null or empty input or symbol yields an empty string, not the
            // input.
            string result = string.Empty;
            if (!string.IsNullOrEmpty(stringToCleanUp) && !string.IsNullOrEmpty(symbol))
            {
                for (int i = 0; i < stringToCleanUp.Length; i++)
                {
                    if (stringToCleanUp.Substring(i, 1) != symbol ||
                        (i + 1 < stringToCleanUp.Length && stringToCleanUp.Substring(i + 1, 1) == symbol))
                    {
                        result += stringToCleanUp.Substring(i, 1);
                    }
                }
            }
            return result;
        }
    }
}
