using System;
using System.IO;
using lorbetec;

namespace HtmlEditor
{
    /// <summary>
    /// The editor's settings. The doctype defaults come from the DocType section of the per-user
    /// options file (ConfigManager.Options), read through lorbetec's DocTypeClassifier; without a
    /// readable file the defaults are "strict" and no XHTML.
    /// </summary>
    internal static class AppSettings
    {
        internal static string OptionsFile
        {
            get
            {
                return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BrireRen"), "HelpCapture.hproj");
            }
        }

        internal static string DefaultDocType
        {
            get
            {
                try
                {
                    if (File.Exists(OptionsFile)) return DocTypeClassifier.GetDocTypeFromConfig(OptionsFile);
                }
                catch (Exception) { }
                return "strict";
            }
        }

        internal static bool DefaultUseXhtml
        {
            get
            {
                try
                {
                    if (File.Exists(OptionsFile)) return DocTypeClassifier.GetUseXhtmlFromConfig(OptionsFile);
                }
                catch (Exception) { }
                return false;
            }
        }
    }
}
