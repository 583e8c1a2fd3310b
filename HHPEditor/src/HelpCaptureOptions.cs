/*
 * Keeps process-wide project settings in static fields. The project folder and name locate a
 * .hproj options file, which is created from an embedded resource when missing. That file is
 * opened lazily into a ConfigManager.Options object, which is cached for later reads.
 */
using System.IO;


namespace HHPEditor
{
    public static class HelpCaptureOptions
    {
        public const string BRIREREN = "BrireRen";

        private static string _projectFolder = string.Empty;
        private static string _projectName = string.Empty;
        private static ConfigManager.Options _options = null;

        public static string ProjectFolder
        {
            get { return _projectFolder; }

            set
            {
                // Switching to another folder drops both cached values, so the next read of
                // Options or OptionsFile rebuilds them for the new folder.
                _options = null;
                _optionsFile = null;
                _projectFolder = value;
            }
        }

        public static string ProjectName
        {
            get { return _projectName; }

            set
            {
                // Unlike ProjectFolder, this setter leaves the cached options path alone, so the
                // name must be set before the folder or before the first read of OptionsFile.
                _projectName = value;
            }
        }


        public static ConfigManager.Options Options
        {
            get
            {
                if (_options == null) _options = ConfigManager.Options.Open(OptionsFile);
                return _options;
            }

            set
            {
                _options = value;
            }
        }

        private static string _optionsFile;
        public static string OptionsFile
        {
            get
            {
                // Every read checks the disk and recreates the file if it is missing, not only the
                // first read.
                if (_optionsFile == null) _optionsFile = Path.Combine(ProjectFolder, ProjectName + ".hproj");
                if (!File.Exists(_optionsFile)) CreateOptionFile(_optionsFile);
                return _optionsFile;
            }
        }

        public static string AppDataFolder
        {
            get
            {

                // Per-user roaming application data folder, with a "BrireRen" subfolder.
                return Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), BRIREREN);
            }
        }

        public static string DefaultDocType
        {
            get
            {
                // Reading this opens the options file through Options, creating the file first if
                // needed.
                return Options.DocTypeConfig.DefaultDocType;
            }
        }

        public static bool DefaultUseXhtml
        {
            get
            {
                return Options.DocTypeConfig.DefaultUseXhtml;
            }
        }


        private static void CreateOptionFile(string optionsFile)
        {
            using (StreamWriter sw = new StreamWriter(optionsFile, false, System.Text.Encoding.UTF8))
            {
                sw.Write(global::HHPEditor.Properties.Resources.ProjectOpions);
                sw.Flush();

            }
        }
    }
}
