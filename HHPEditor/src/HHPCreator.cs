/*
 * Sets up the companion files of an HTML Help project next to a given .hhp path, then builds the
 * .hhp itself from a template. The constructor derives the project name and the .hhc, .hhk and
 * .hproj paths from the .hhp path. It creates whichever of those files are missing, filling the
 * .hproj from a per-user default that HprojFileDefault prepares. The caller then sets Language,
 * Title or DefaultFont and calls CreateNewHelpProjectFile. That method writes the template, reads
 * the result back through HHPReader, applies the settings and saves it with HHPWriter.
 */
using System;
using System.Text;
using System.IO;
using System.Drawing;
using lorbetec;

namespace HHPEditor
{
    public class HHPCreator
    {

        /// <summary>
        /// Placeholder tokens that are replaced by the project name and the title when template
        /// text is written.
        /// </summary>
        private const string PROJECT_NAME = "{Project}";
        private const string PROJECT_TITLE = "{Title}";
        private string _projectName = string.Empty;
        private string _hhpFile = string.Empty;
        private string _compiledFile = string.Empty;
        private string _rootFolder = string.Empty;
        private string _hhcFile = string.Empty;
        private string _hhkFile = string.Empty;
        private string _hprojFile = string.Empty;
        private string _language = string.Empty;
        private Font _defaultFont = null;
        private string _title = string.Empty;
        private string _defaultTopic = string.Empty;


        public HHPCreator(string hhpFile)
        {
            _hhpFile = hhpFile;
            // For C:\Docs\Guide.hhp the name is Guide and the companion paths become
            // C:\Docs\Guide.hhc, .hhk and .hproj. These paths are fixed here, so setting
            // ProjectName later changes only the template substitution.
            _projectName = Path.GetFileNameWithoutExtension(_hhpFile);
            _rootFolder = Path.GetDirectoryName(_hhpFile);
            _hhcFile = Path.Combine(_rootFolder, Path.GetFileNameWithoutExtension(_hhpFile) + ".hhc");
            _hhkFile = Path.Combine(_rootFolder, Path.GetFileNameWithoutExtension(_hhpFile) + ".hhk");
            _hprojFile = Path.Combine(_rootFolder, Path.GetFileNameWithoutExtension(_hhpFile) + ".hproj");

		if (!Directory.Exists(_rootFolder))
		{
			Directory.CreateDirectory(_rootFolder);
		}

			// Existing contents and index files are kept and only a missing one is written: the
			// contents template gets {Project} filled in, and the index template is written as is.
			if (!File.Exists(_hhcFile))
			{
				string fileContent = Properties.Resources.HhcTemplate;
				fileContent = fileContent.Replace(PROJECT_NAME, _projectName);
				WriteFile(_hhcFile, fileContent, Encoding.Default);
			}
			if (!File.Exists(_hhkFile))
			{
				WriteFile(_hhkFile, Properties.Resources.HhkTemplate, Encoding.Default);
			}
            // The .hproj is copied only when the default file really exists, because
            // HprojFileDefault can fail to write it without reporting anything.
            if (!File.Exists(_hprojFile))
            {
			    string hprojFileDefault = HprojFileDefault();
				if (File.Exists(hprojFileDefault))
				{
					File.Copy(hprojFileDefault, _hprojFile, true);
				}
            }
        }


        public static void CreateContentFile(string filename)
        {
            WriteFile(filename, Properties.Resources.HhcTemplate, Encoding.Default);
        }

        public static void CreateIndexFile(string filename)
        {
            WriteFile(filename, Properties.Resources.HhkTemplate, Encoding.Default);
        }

        /// <summary>
        /// Returns the path of default.hproj in the per-user data folder, creating the folder and
        /// file first if needed. A copy from the application's directory is preferred; otherwise
        /// the embedded project options resource is written in UTF-8. The path may name no file if
        /// writing the resource fails.
        /// </summary>
        private string HprojFileDefault()
        {
            if (!Directory.Exists(HelpCaptureOptions.AppDataFolder))
            {
                Directory.CreateDirectory(HelpCaptureOptions.AppDataFolder);
            }
            string hprojFileDefault = Path.Combine(HelpCaptureOptions.AppDataFolder, "default.hproj");
            if (!File.Exists(hprojFileDefault))
            {
                //try to get default.hproj from the application directory
                string exeDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
                string curDefault = Path.Combine(exeDir, "default.hproj");
                if (File.Exists(curDefault))
                {
                    File.Copy(curDefault, hprojFileDefault);
                }
                else
                {
                    WriteFile(hprojFileDefault, Properties.Resources.ProjectOpions, Encoding.UTF8);
                }
            }
            return hprojFileDefault;
        }

        /// <summary>
        /// Overwrites fileName with the given text. Any exception is caught and dropped, so callers
        /// that need the file must check File.Exists afterwards.
        /// </summary>
        private static void WriteFile(string fileName, string fileContent, Encoding encoding)
        {
            try
            {
                using (StreamWriter sw = new StreamWriter(fileName, false, encoding))
                {
                    sw.Write(fileContent);
                    sw.Flush();
                }
            }
            catch { }
        }

        public string ProjectName
        {
            get { return _projectName; }
            set { _projectName = value; }
        }

        public string CompiledFile
        {
            get { return _compiledFile; }
            set { _compiledFile = value; }
        }

        public string Language
        {
            get { return _language; }
            set { _language = value; }
        }

        public Font DefaultFont
        {
            get { return _defaultFont; }
            set { _defaultFont = value; }
        }

        public string DefaultTopic
        {
            get { return _defaultTopic; }
            set { _defaultTopic = value; }
        }

        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }

        /// <summary>
        /// Language, Title and DefaultFont are read only here, so they must be set before this
        /// call. Errors while reading or writing the template are shown to the user instead of
        /// thrown, and the result is true exactly when the .hhp exists afterwards.
        /// </summary>
        public bool CreateNewHelpProjectFile(string hhpTemplate)
        {

            try
            {
                using (StreamReader sr = new StreamReader(hhpTemplate, Encoding.Default))
                {
                    string fileContent = sr.ReadToEnd();
                    fileContent = fileContent.Replace(PROJECT_NAME, _projectName);
                    fileContent = fileContent.Replace(PROJECT_TITLE, _title);

                    StreamWriter sw = new StreamWriter(_hhpFile, false, Encoding.Default);
                    sw.Write(fileContent);
                    sw.Close();
                }
            }
            catch (Exception ex) { Utils.ShowErrorMessage(ex, "HelpEditor.CreateNewHelpProjectFile"); }

            if (!File.Exists(_hhpFile))
                return false;
            else
            {
                // The parse-and-rewrite pass lets these options be set even when the template has
                // no line for them. An empty Language or Title, or a null font, leaves the
                // template's value in place.
                HHPReader hhpReader = new HHPReader();
                HHP hhp = hhpReader.Read(_hhpFile);
                if (_language.Length > 0)
                    hhp.Options.Language = _language;
                if (_title.Length > 0)
                    hhp.Options.Title = _title;
                if (_defaultFont != null)
                {
                    hhp.Options.DefaultFont.Font = _defaultFont.Name;
                    // The point size is truncated to whole points, so a 9.75 pt font is stored as
                    // 9.
                    hhp.Options.DefaultFont.Points = (int)_defaultFont.Size;
                }
                HHPWriter hhpWriter = new HHPWriter();
                hhpWriter.Write(hhp, _hhpFile);
                return true;
            }
        }
    }

}
