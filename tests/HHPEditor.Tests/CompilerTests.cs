/*
 * Compiles small help projects end to end with HHPCompiler and checks what the compile leaves
 * behind. Page and Sitemap write pages and sitemaps into a fresh folder, and NewProject copies
 * hhc.exe from the test output folder into a new ProgramFiles folder before returning the project
 * folder. Each test reads its .hhp with HHPReader, compiles it, and then inspects the written file
 * list and the log. It also lists and extracts the .chm with the external chmls program through
 * Run. NewProject must run before compiling, and the ProgramFiles value it sets stays in the
 * process for later tests.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using HHPEditor;
using Xunit;

namespace HHPEditor.Tests
{
    public class CompilerTests
    {
        /// <summary>
        /// Writes a page whose head is opened but not closed: callers begin the body with
        /// "&lt;/head&gt;&lt;body&gt;", putting any extra head elements before it, and the closing
        /// body and html tags are appended here. The folder is created first, so pages can go into
        /// subfolders such as topics.
        /// </summary>
        private static void Page(string file, string body)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllText(file, "<html><head><title>t</title><meta http-equiv=\"Content-Type\" content=\"text/html; charset=utf-8\">" + body + "</body></html>");
        }

        /// <summary>
        /// Builds a sitemap with one entry whose Local value is inserted as given, so callers can
        /// pass character references such as &amp;#47; through to the file unchanged.
        /// </summary>
        private static string Sitemap(string local)
        {
            return "<html><body><ul><li><object type=\"text/sitemap\"><param name=\"Name\" value=\"x\"><param name=\"Local\" value=\"" + local + "\"></object></ul></body></html>";
        }

        /// <summary>
        /// Runs the program without the shell so that standard output can be redirected. The whole
        /// output is read before waiting for exit, because a program that fills the pipe would
        /// otherwise block. Standard error is not captured and the exit code is ignored.
        /// </summary>
        private static string Run(string exe, string args)
        {
            ProcessStartInfo psi = new ProcessStartInfo(exe, args) { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process p = Process.Start(psi))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        private static string NewProject()
        {
            // HHPCompiler finds hhc.exe under %ProgramFiles%\HTML Help Workshop: here the stand-in.
            string programFiles = ProjectFileTests.NewDir();
            Directory.CreateDirectory(Path.Combine(programFiles, "HTML Help Workshop"));
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hhc.exe"), Path.Combine(programFiles, "HTML Help Workshop", "hhc.exe"));
            // Setting ProgramFiles changes the environment of the whole process and is not
            // restored, so later tests in the same run see this folder too.
            Environment.SetEnvironmentVariable("ProgramFiles", programFiles);
            return ProjectFileTests.NewDir();
        }

        [Fact]
        public void CompileListsPagesWritesFileListAndYieldsChm()
        {
            string dir = NewProject();
            // index.html links to a stylesheet and to a page in a subfolder, and one.html links on
            // with "two.html#x", which resolves against topics/ only. Nothing links to
            // unused.html.
            Page(Path.Combine(dir, "index.html"), "<link rel=\"stylesheet\" href=\"style.css\"></head><body><a href=\"topics/one.html\">1</a>");
            Page(Path.Combine(dir, "topics", "one.html"), "</head><body>a \u2013 b <a href=\"two.html#x\">2</a>");
            Page(Path.Combine(dir, "topics", "two.html"), "</head><body>two");
            Page(Path.Combine(dir, "unused.html"), "</head><body>not linked");
            File.WriteAllText(Path.Combine(dir, "style.css"), "body { }");
            File.WriteAllText(Path.Combine(dir, "p.hhc"), Sitemap("index.html"));
            // The index as HtmlHelpContentTree writes it: "/" as a character reference, which hhc.exe decodes.
            File.WriteAllText(Path.Combine(dir, "p.hhk"), Sitemap("topics&#47;one.html"));
            // [FILES] holds only an include of p_files.txt, which the compile writes from the
            // pages it collected. The log file name lets the test read hhc.exe's messages
            // afterwards.
            File.WriteAllText(Path.Combine(dir, "p.hhp"), "[OPTIONS]\nCompiled file=p.chm\nContents file=p.hhc\nIndex file=p.hhk\n" +
                "Default topic=index.html\nLanguage=0x407 German (Germany)\nError log file=p.log\n[FILES]\n#include p_files.txt\n" +
                "[ALIAS]\nIDH_ONE=topics/one.html\n[MAP]\n#define IDH_ONE 10\n");

            // A German project compiles directly when the calling thread's locale is German.
            HHP hhp = new HHPReader().Read(Path.Combine(dir, "p.hhp"));
            HHPCompiler compiler = new HHPCompiler(hhp);
            // The culture is saved and restored in finally, so the German locale does not leak
            // into later tests even when CompileHHP throws.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try { Assert.True(compiler.CompileHHP()); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }

            // Pages come from the default topic, contents, index and links followed from them.
            Assert.Equal(new[] { "index.html", Path.Combine("topics", "one.html"), Path.Combine("topics", "two.html") },
                compiler.HtmlFiles.ConvertAll(f => f.Substring(dir.Length + 1)).ToArray());
            // Backslashes in the written list are turned into slashes and the trailing newline is
            // trimmed before comparing. The stylesheet comes after all pages, and unused.html is
            // absent.
            Assert.Equal(new[] { "index.html", "topics/one.html", "topics/two.html", "style.css" },
                File.ReadAllText(Path.Combine(dir, "p_files.txt")).Replace('\\', '/').Trim().Split('\n'));
            Assert.Contains("Writing CHM", File.ReadAllText(Path.Combine(dir, "p.log")));
            // The index entry written with &#47; must not come back from hhc.exe as an undefined
            // anchor.
            Assert.DoesNotContain("Anchor topics&#47;one.html undefined", File.ReadAllText(Path.Combine(dir, "p.log")));

            // chmls lists the paths stored in the archive. /topics/two.html shows that the link
            // followed from a subfolder page was compiled in.
            string list = Run("chmls", "list \"" + Path.Combine(dir, "p.chm") + "\"");
            Assert.Contains("/topics/two.html", list);
            Assert.DoesNotContain("unused.html", list);

            // The page in the subfolder was prepared: its dash is plain ASCII in the .chm, not in the project.
            string extracted = Path.Combine(dir, "one.out");
            Run("chmls", "extract \"" + Path.Combine(dir, "p.chm") + "\" /topics/one.html \"" + extracted + "\"");
            Assert.Contains("a - b", File.ReadAllText(extracted));
            Assert.Contains("a \u2013 b", File.ReadAllText(Path.Combine(dir, "topics", "one.html")));

            // A project without a contents file compiles too, and a windows-1252 page keeps its
            // question marks: the non-breaking hyphen, which that encoding lacks, is not searched for as "?".
            File.WriteAllText(Path.Combine(dir, "w.html"), "<html><head><meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1252\"></head><body><a href=\"w.html?x=1\">Why?</a></body></html>", Encoding.GetEncoding(1252));
            // This project names no contents or index file and lists its single page directly in
            // [FILES].
            File.WriteAllText(Path.Combine(dir, "w.hhp"), "[OPTIONS]\nCompiled file=w.chm\nDefault topic=w.html\nError log file=w.log\n[FILES]\nw.html\n");
            Assert.True(new HHPCompiler(new HHPReader().Read(Path.Combine(dir, "w.hhp"))).CompileHHP());
            Run("chmls", "extract \"" + Path.Combine(dir, "w.chm") + "\" /w.html \"" + Path.Combine(dir, "w.out") + "\"");
            // Both the query string in the link and the question mark in the link text are real
            // '?' characters in the windows-1252 file and must come through the compile unchanged.
            Assert.Contains("w.html?x=1\">Why?", File.ReadAllText(Path.Combine(dir, "w.out")));
        }

        [Fact]
        public void FailedCompileLeavesNoChmButItsLog()
        {
            string dir = NewProject();
            Page(Path.Combine(dir, "index.html"), "</head><body>index");
            File.WriteAllText(Path.Combine(dir, "p.hhc"), Sitemap("index.html"));
            File.WriteAllText(Path.Combine(dir, "p.hhp"), "[OPTIONS]\nCompiled file=p.chm\nContents file=p.hhc\nDefault topic=index.html\nError log file=p.log\n[FILES]\nindex.html\nmissing.html\n");
            // The log of a failed compile is opened in Notepad (xdg-open on Unix): here openers that do nothing.
            string openers = ProjectFileTests.NewDir();
            // Each opener name becomes a symbolic link to /bin/true, which exits at once. Putting
            // the folder first in PATH, joined with ':', makes these links found before any real
            // opener. Both steps need a Unix-like host, and PATH is not restored.
            foreach (string opener in new[] { "notepad.exe", "xdg-open" }) Run("ln", "-s /bin/true \"" + Path.Combine(openers, opener) + "\"");
            Environment.SetEnvironmentVariable("PATH", openers + ":" + Environment.GetEnvironmentVariable("PATH"));

            // [FILES] names missing.html, which is never written, so the compile must return false
            // and leave no p.chm. The log must still hold the message about the missing page.
            Assert.False(new HHPCompiler(new HHPReader().Read(Path.Combine(dir, "p.hhp"))).CompileHHP());
            Assert.False(File.Exists(Path.Combine(dir, "p.chm")));
            Assert.Contains("missing.html does not exist", File.ReadAllText(Path.Combine(dir, "p.log")));
        }
    }
}
