// Stand-in for hhc.exe, the HTML Help Workshop command-line compiler ("hhc.exe project.hhp"), as
// HHPEditor.HHPCompiler runs it: compiles the project with chmcmd (Debian package fp-utils) and
// prints the compiler's log on standard output. chmcmd reads no "#include" in [FILES] and wants
// [MAP] before [ALIAS], so it is given a copy of the project with the includes written out and
// [MAP] moved up; the .chm lands where the project's "Compiled file" says.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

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
            File.WriteAllText(copy, Prepare(hhp, dir), new UTF8Encoding(false));
            try
            {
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
                    return p.ExitCode;
                }
            }
            finally
            {
                File.Delete(copy);
            }
        }

        // The project text as chmcmd takes it.
        private static string Prepare(string hhp, string dir)
        {
            List<string> head = new List<string>();
            List<string> map = new List<string>();
            List<string> current = head;
            string section = "";
            bool hasCompiledFile = false;
            foreach (string raw in File.ReadAllLines(hhp, Encoding.Default))
            {
                string line = raw.Trim();
                if (line.StartsWith("["))
                {
                    section = line.ToUpperInvariant();
                    current = section == "[MAP]" ? map : head;
                }
                else if (section == "[OPTIONS]" && line.ToLowerInvariant().StartsWith("compiled file"))
                    hasCompiledFile = true;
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
            if (!hasCompiledFile && options >= 0)
                head.Insert(options + 1, "Compiled file=" + Path.GetFileNameWithoutExtension(hhp) + ".chm");
            // [MAP] goes where [ALIAS] began, or at the end when there is no [ALIAS].
            int alias = head.FindIndex(l => l.Trim().ToUpperInvariant() == "[ALIAS]");
            if (alias < 0) head.AddRange(map); else head.InsertRange(alias, map);
            return string.Join("\n", head) + "\n";
        }
    }
}
