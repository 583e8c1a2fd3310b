// Stand-in for hhc.exe, the HTML Help Workshop command-line compiler ("hhc.exe project.hhp"), as
// HHPEditor.HHPCompiler runs it: compiles the project with chmcmd (Debian package fp-utils) and
// prints the compiler's log on standard output. chmcmd reads no "#include" in [FILES] and wants
// [MAP] before [ALIAS], so it is given a copy of the project with the includes written out and
// [MAP] moved up; the .chm lands where the project's "Compiled file" says. chmcmd does not decode
// character references in the contents and index files as hhc.exe does ("topics&#47;a.htm"), so for
// the run those files are swapped for copies with the references in param values decoded (under
// their own names, which the .chm keeps; the originals wait beside them as .original) and put back
// after. hhc.exe leaves no .chm when it fails; the one chmcmd leaves then is removed.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Globalization;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace hhc
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.WriteLine("Usage: hhc <project.hhp>");
                return 0;
            }
            string hhp = Path.GetFullPath(args[0]);
            if (!File.Exists(hhp))
            {
                Console.WriteLine("HHC3004: Error: The project file " + args[0] + " could not be found.");
                return 0;
            }
            string dir = Path.GetDirectoryName(hhp);
            string copy = Path.Combine(dir, "~" + Path.GetFileNameWithoutExtension(hhp) + ".chmcmd.hhp");
            List<string> sitemaps = new List<string>();
            string compiled;
            try
            {
                File.WriteAllText(copy, Prepare(hhp, dir, sitemaps, out compiled), new UTF8Encoding(false));
                ProcessStartInfo psi = new ProcessStartInfo("chmcmd", "\"" + Path.GetFileName(copy) + "\"");
                psi.WorkingDirectory = dir;
                psi.UseShellExecute = false;
                psi.RedirectStandardOutput = true;
                psi.RedirectStandardError = true;
                using (Process p = Process.Start(psi))
                {
                    p.ErrorDataReceived += delegate (object s, DataReceivedEventArgs e) { if (e.Data != null) Console.WriteLine(e.Data); };
                    p.BeginErrorReadLine();
                    Console.Write(p.StandardOutput.ReadToEnd());
                    p.WaitForExit();
                    if (p.ExitCode != 0 && compiled != null) File.Delete(Path.Combine(dir, compiled));
                    return p.ExitCode;
                }
            }
            finally
            {
                File.Delete(copy);
                foreach (string sitemap in sitemaps) { File.Delete(sitemap); File.Move(sitemap + ".original", sitemap); }
            }
        }

        // The project text as chmcmd takes it.
        private static string Prepare(string hhp, string dir, List<string> sitemaps, out string compiled)
        {
            List<string> head = new List<string>();
            List<string> map = new List<string>();
            List<string> current = head;
            string section = "";
            compiled = null;
            int language = 0x409;
            List<string> found = new List<string>();
            foreach (string raw in File.ReadAllLines(hhp, Encoding.Default))
            {
                string line = raw.Trim();
                string key = line.Split('=')[0].Trim().ToLowerInvariant(), value = line.Substring(line.IndexOf('=') + 1).Trim();
                if (line.StartsWith("["))
                {
                    section = line.ToUpperInvariant();
                    current = section == "[MAP]" ? map : head;
                }
                else if (section == "[OPTIONS]" && key == "compiled file")
                    compiled = value;
                else if (section == "[OPTIONS]" && key == "language")
                    language = Convert.ToInt32(value.Split(' ')[0], 16);
                else if (section == "[OPTIONS]" && (key == "contents file" || key == "index file") && File.Exists(Path.Combine(dir, value.Replace('\\', '/'))))
                    found.Add(Path.Combine(dir, value.Replace('\\', '/')));
                if (section == "[FILES]" && line.ToLowerInvariant().StartsWith("#include"))
                {
                    string included = Path.Combine(dir, line.Substring(8).Trim().Replace('\\', '/'));
                    if (File.Exists(included))
                        foreach (string file in File.ReadAllLines(included, Encoding.Default))
                            if (file.Trim().Length > 0) current.Add(file.Trim().Replace('\\', '/'));
                    continue;
                }
                current.Add(raw);
            }
            int options = head.FindIndex(l => l.Trim().ToUpperInvariant() == "[OPTIONS]");
            if (compiled == null && options >= 0)
                head.Insert(options + 1, "Compiled file=" + (compiled = Path.GetFileNameWithoutExtension(hhp) + ".chm"));
            // The contents and index files are in the language's code page, as HHPCompiler prepares them.
            Encoding encoding = Encoding.GetEncoding(new CultureInfo(language).TextInfo.ANSICodePage);
            foreach (string sitemap in found)
            {
                File.Move(sitemap, sitemap + ".original");
                sitemaps.Add(sitemap);
                File.WriteAllText(sitemap, Regex.Replace(File.ReadAllText(sitemap + ".original", encoding), "(?i)<param[^>]*value=\"[^\"]*",
                    m => Regex.Replace(m.Value, "(?i)&#x?[0-9a-f]+;", r => WebUtility.HtmlDecode(r.Value))), encoding);
            }
            // [MAP] goes where [ALIAS] began, or at the end when there is no [ALIAS].
            int alias = head.FindIndex(l => l.Trim().ToUpperInvariant() == "[ALIAS]");
            if (alias < 0) head.AddRange(map); else head.InsertRange(alias, map);
            return string.Join("\n", head) + "\n";
        }
    }
}
