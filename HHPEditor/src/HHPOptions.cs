/*
 * Carries the [OPTIONS] values of a project as nullable properties. Null means the option line was
 * absent or rejected, and a value means HHPReader accepted it. Yes/No options are bools, AutoTOC
 * is a byte, and file names and other text are kept as read. EnglishName converts between the
 * stored Language text and an English language name through LcidLanguage.
 */
namespace HHPEditor
{
    public class HHPOptions
    {
        private bool? _AutoIndex;
        public bool? AutoIndex { get { return _AutoIndex; } set { _AutoIndex = value; } }
        private byte? _AutoTOC;
        /// <summary>
        /// A byte, so HHPReader's byte.Parse accepts only 0 to 255; a larger number throws and ends
        /// the read.
        /// </summary>
        public byte? AutoTOC { get { return _AutoTOC; } set { _AutoTOC = value; } }
        private bool? _BinaryIndex;
        public bool? BinaryIndex { get { return _BinaryIndex; } set { _BinaryIndex = value; } }
        private bool? _BinaryTOC;
        public bool? BinaryTOC { get { return _BinaryTOC; } set { _BinaryTOC = value; } }
        private string _Compatibility;
        public string Compatibility { get { return _Compatibility; } set { _Compatibility = value; } }
        private string _CompiledFile;
        public string CompiledFile { get { return _CompiledFile; } set { _CompiledFile = value; } }
        private string _ContentsFile;
        public string ContentsFile { get { return _ContentsFile; } set { _ContentsFile = value; } }
        private bool? _CreateCHIFile;
        public bool? CreateCHIFile { get { return _CreateCHIFile; } set { _CreateCHIFile = value; } }
        private bool? _DBCS;
        public bool? DBCS { get { return _DBCS; } set { _DBCS = value; } }

        //Default setting
        private DefaultFont _DefaultFont;
        /// <summary>
        /// HHPReader assigns an empty DefaultFont before reading, so after a read this is non-null
        /// even when the file has no DefaultFont line.
        /// </summary>
        public DefaultFont DefaultFont { get { return _DefaultFont; } set { _DefaultFont = value; } }

        private string _DefaultWindow;
        public string DefaultWindow { get { return _DefaultWindow; } set { _DefaultWindow = value; } }
        private string _DefaultTopic;
        public string DefaultTopic { get { return _DefaultTopic; } set { _DefaultTopic = value; } }

        /// <summary>
        /// For each bool? option, HHPReader accepts only yes or no, in any letter case, before
        /// converting.
        /// </summary>
        private bool? _DisplayCompileNotes;
        public bool? DisplayCompileNotes { get { return _DisplayCompileNotes; } set { _DisplayCompileNotes = value; } }
        private bool? _DisplayCompileProgress;
        public bool? DisplayCompileProgress { get { return _DisplayCompileProgress; } set { _DisplayCompileProgress = value; } }
        private bool? _EnhancedDecompilation;
        public bool? EnhancedDecompilation { get { return _EnhancedDecompilation; } set { _EnhancedDecompilation = value; } }
        private string _ErrorLogFile;
        public string ErrorLogFile { get { return _ErrorLogFile; } set { _ErrorLogFile = value; } }
        private bool? _Flat;
        public bool? Flat { get { return _Flat; } set { _Flat = value; } }
        private string _FullTextSearchStopListFile;
        public string FullTextSearchStopListFile { get { return _FullTextSearchStopListFile; } set { _FullTextSearchStopListFile = value; } }
        private bool? _FullTextSearch;
        public bool? FullTextSearch { get { return _FullTextSearch; } set { _FullTextSearch = value; } }
        private string _IndexFile;
        public string IndexFile { get { return _IndexFile; } set { _IndexFile = value; } }

        private string _Language;
        /// <summary>
        /// Holds the Language value text as it appears in the project file; HHPReader stores it
        /// without checking it.
        /// </summary>
        public string Language { get { return _Language; } set { _Language = value; } }
        public string EnglishName
        {
            get
            {
                // Any exception while building LcidLanguage from Language or reading its name is
                // caught and turned into an empty string, so reading this property never throws.
                try
                {
                    LcidLanguage lang = new LcidLanguage(this.Language, true);
                    return lang.EnglishName;
                }
                catch
                {
                    return string.Empty;
                }
            }
            set
            {
                // Unlike the getter, the setter catches nothing: an exception from LcidLanguage
                // reaches the caller and leaves Language unchanged.
                LcidLanguage lang = new LcidLanguage(value);
                this.Language = lang.HHPLanguageName;
            }
        }
        private string _PREFIX;
        public string PREFIX { get { return _PREFIX; } set { _PREFIX = value; } }
        private string _SampleStagingPath;
        public string SampleStagingPath { get { return _SampleStagingPath; } set { _SampleStagingPath = value; } }
        private string _SampleListFile;
        public string SampleListFile { get { return _SampleListFile; } set { _SampleListFile = value; } }
        private string _TMPDIR;
        public string TMPDIR { get { return _TMPDIR; } set { _TMPDIR = value; } }
        private string _Title;
        public string Title { get { return _Title; } set { _Title = value; } }
    }
}
