/*
 * Supplies application-wide settings as static, lazily cached values: assembly metadata, runtime
 * version, per-user folders and the options loaded from a file under the user's application data
 * folder. Each metadata property reads one key from a NameValueCollection that GetAssemblyAttribs
 * builds once per assembly and keeps in a static field. The build date comes from the assembly
 * version numbers, with the file's write time as fallback. The option getters look up a property
 * of Options.UnhandledExceptionManagerConfig by name through reflection and return the caller's
 * default whenever anything fails.
 */
using System.IO;
using System.Reflection;
using System;
using System.Text.RegularExpressions;
using System.Collections.Specialized;
using Microsoft.VisualBasic;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using ConfigManager;

namespace ExceptionManager
{
    class AppSettings
    {

        #region Constants
        /// <summary>
        /// Folder name appended to both the per-user and the all-users application data paths.
        /// </summary>
        internal const string BRIREREN = "BrireRen";
        #endregion

        #region Module - Private
        static string _strAppBase;
        /// <summary>
        /// Cached result of RuntimeVersion; null until its first read.
        /// </summary>
        static string _strRuntimeVersion;
        const string DefaultEmailTo = "support@reports.example";
        /// <summary>
        /// Subfolder of AppDataFolder() that ExceptionLogFolder() returns and creates.
        /// </summary>
        const string EXCEPTION_LOG_FOLDER = "exceptions";
        /// <summary>
        /// Cached full path of the options file; built once on first read of OptionsFile.
        /// </summary>
        static string _optionsFile;

        static NameValueCollection _objCommandLineArgs = null;
        /// <summary>
        /// Attribute collection for the executing assembly, shared by every App* metadata property,
        /// so only the first of them pays for the reflection.
        /// </summary>
        static NameValueCollection _objAssemblyExecutedAttribs = null;
        /// <summary>
        /// Attribute collection for the entry assembly (or calling assembly), kept apart from the
        /// executing one because the two can differ when this library is hosted by another program.
        /// </summary>
        static NameValueCollection _objAssemblyAttribs = null;
        /// <summary>
        /// Loaded options; null means not loaded yet, and assigning null through the setter makes
        /// the next read load the file again.
        /// </summary>
        static Options _options = null;
        #endregion

        #region Constructors
        /// <summary>
        /// Private so the class is used only through its static members.
        /// </summary>
        private AppSettings()
        {
        }
        #endregion

        #region Properties - Public
        /// <summary>
        /// Loads the options from OptionsFile on first read and returns the same instance
        /// afterwards; the setter replaces the cached instance without writing anything to disk.
        /// </summary>
        public static Options Options
        {
            get
            {
                if (_options == null)
                    _options = BaseConfigurationSection<ConfigManager.Options>.Open(OptionsFile);
                return _options;
            }
            set
            {
                _options = value;
            }
        }

        /// <summary>
        /// If AppDataFolder() could not create its folder it returns an empty string, and
        /// Path.Combine then yields the bare file name, which resolves against the current
        /// directory.
        /// </summary>
        public static string OptionsFile
        {
            get
            {
                if (_optionsFile == null)
                    _optionsFile = Path.Combine(AppDataFolder(), "HelpCapture.hproj");
                return _optionsFile;
            }
        }

        /// <summary>
        /// Reads Product from the entry assembly rather than this one, so it names the program that
        /// hosts this library.
        /// </summary>
        public static string ParentAppProduct
        {
            get
            {
                if (_objAssemblyAttribs == null)
                    _objAssemblyAttribs = GetAssemblyAttribs(false);

                return _objAssemblyAttribs["Product"];
            }
        }

        /// <summary>
        /// Stored as the DateTime's string form, made when the collection was built, so its format
        /// follows the culture at that moment.
        /// </summary>
        public static string AppBuildDate
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["BuildDate"];
            }
        }

        public static string AppProduct
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["Product"];
            }
        }

        public static string AppCompany
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["Company"];
            }
        }

        public static string AppCopyright
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["Copyright"];
            }
        }

        public static string AppDescription
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["Description"];
            }
        }

        public static string AppTitle
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["Title"];
            }
        }

        public static string AppFullName
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["FullName"];
            }
        }

        public static string RuntimeVersion
        {
            get
            {
                if (_strRuntimeVersion == null)
                    _strRuntimeVersion = Regex.Match(Environment.Version.ToString(), @"\d+.\d+.\d+").ToString();
                return _strRuntimeVersion;
            }
        }

        public static string AppVersion
        {
            get
            {
                if (_objAssemblyExecutedAttribs == null)
                    _objAssemblyExecutedAttribs = GetAssemblyAttribs(true);
                return _objAssemblyExecutedAttribs["Version"];
            }
        }

        /// <summary>
        /// Falls back to the built-in address when the option is missing, not a string, or empty.
        /// </summary>
        public static string EmailTo
        {
            get
            {
                return GetUnhandledExceptionStringOption("EmailTo", DefaultEmailTo);
            }
        }

        /// <summary>
        /// Uses this assembly's file location, not the entry program's, so it is this library's
        /// folder.
        /// </summary>
        public static string AppPath
        {
            get
            {
                return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            }
        }

        public static string AppFileName
        {
            get
            {
                return Path.GetFileName(Assembly.GetExecutingAssembly().Location);
            }
        }
        #endregion

        #region Functions - Public
        /// <summary>
        /// True gives this assembly; false gives the entry assembly, or the calling assembly when
        /// there is no managed entry point.
        /// </summary>
        static Assembly GetAssembly(bool GetExecutingAssembly)
        {
            if (GetExecutingAssembly)
                return Assembly.GetExecutingAssembly();
            else if (Assembly.GetEntryAssembly() == null)
                return Assembly.GetCallingAssembly();
            else
                return Assembly.GetEntryAssembly();
        }

        static NameValueCollection GetAssemblyAttribs(bool GetExecutingAssembly = true)
        {
            Assembly objAssembly;
            object objAttrib;
            object[] objAttribs;
            NameValueCollection objAttribNameValueCollection = new NameValueCollection();

            objAssembly = GetAssembly(GetExecutingAssembly);
            objAttribs = objAssembly.GetCustomAttributes(false);
            foreach (object _objAttrib in objAttribs)
            {
                objAttrib = _objAttrib;
                // The attribute's full type name selects the case; any other attribute leaves
                // strValue empty and is skipped by the check below.
                string strKey = objAttrib.GetType().ToString();
                string strValue = "";
                switch (strKey)
                {
                    case "System.Reflection.AssemblyTrademarkAttribute":   // Get the trademark information from the assembly custom attributes.
                        {
                            strKey = "Trademark";
                            strValue = ((AssemblyTrademarkAttribute)objAttrib).Trademark.ToString();
                            break;
                        }

                    case "System.Reflection.AssemblyProductAttribute":   // Gets the product information from the assembly custom attributes.
                        {
                            strKey = "Product";
                            strValue = ((AssemblyProductAttribute)objAttrib).Product.ToString();
                            break;
                        }

                    case "System.Reflection.AssemblyCopyrightAttribute":   // Gets the copyright information from the assembly custom attributes.
                        {
                            strKey = "Copyright";
                            strValue = ((AssemblyCopyrightAttribute)objAttrib).Copyright.ToString();
                            break;
                        }

                    case "System.Reflection.AssemblyCompanyAttribute":   // Gets the company information from the assembly custom attributes.
                        {
                            strKey = "Company";
                            strValue = ((AssemblyCompanyAttribute)objAttrib).Company.ToString();
                            break;
                        }

                    case "System.Reflection.AssemblyTitleAttribute":   // Gets the product title information from the assembly custom attributes.
                        {
                            strKey = "Title";
                            strValue = ((AssemblyTitleAttribute)objAttrib).Title.ToString();
                            break;
                        }

                    case "System.Reflection.AssemblyDescriptionAttribute":   // Gets the description information from the assembly custom attributes.
                        {
                            strKey = "Description";
                            strValue = ((AssemblyDescriptionAttribute)objAttrib).Description.ToString();
                            break;
                        }
                }

                // Adds only non-empty values and only when the key is not yet present, so the
                // first non-empty attribute of a kind wins.
                if (!string.IsNullOrEmpty(strValue) & string.IsNullOrEmpty(objAttribNameValueCollection[strKey]))
                    objAttribNameValueCollection.Add(strKey, strValue);
            }

            // These three keys are added unconditionally after the loop.
            objAttribNameValueCollection.Add("BuildDate", AssemblyBuildDate(objAssembly).ToString());
            objAttribNameValueCollection.Add("Version", objAssembly.GetName().Version.ToString());
            objAttribNameValueCollection.Add("FullName", objAssembly.FullName);
            return objAttribNameValueCollection;
        }

        /// <summary>
        /// Returns DateTime.MaxValue when the write time cannot be read, for example when the
        /// location is not accessible.
        /// </summary>
        static DateTime AssemblyFileTime(Assembly objAssembly)
        {
            try
            {
                return File.GetLastWriteTime(objAssembly.Location);
            }
            catch (Exception ex)
            {
                return DateTime.MaxValue;
            }
        }

        /// <summary>
        /// With blnForceFileDate false the date is decoded from the version number; the file time
        /// is used only when that decoding looks implausible.
        /// </summary>
        static DateTime AssemblyBuildDate(Assembly objAssembly, bool blnForceFileDate = false)
        {
            DateTime dtBuildDate;
            var objVersion = objAssembly.GetName().Version;
            if (blnForceFileDate) // Force use of the file date and time as the build date and time        
            {
                dtBuildDate = AssemblyFileTime(objAssembly);
            }
            else // Use the build date and time that is stored in the assembly
            {
                // Build counts days and Revision counts two-second steps from 1 January 2000; for
                // example Build 7000 and Revision 21600 give 7000 days plus 43,200 seconds, which
                // is 12:00 on that day.
                dtBuildDate = Conversions.ToDate("01/01/2000").AddDays(objVersion.Build).AddSeconds(objVersion.Revision * 2);

                // If daylight saving time is in effect, the hours will be off so correct it here.
                if (TimeZone.IsDaylightSavingTime(dtBuildDate, TimeZone.CurrentTimeZone.GetDaylightChanges(dtBuildDate.Year)))
                    dtBuildDate = dtBuildDate.AddHours(1);

                // Falls back to the file time when the decoded date is in the future, Build is
                // below 730, or Revision is 0; for instance a version with Revision 0 always takes
                // the file's write time.
                if (DateTime.Compare(dtBuildDate, DateTime.Now) > 0 | objVersion.Build < 730 | objVersion.Revision == 0)
                    dtBuildDate = AssemblyFileTime(objAssembly);
            }

            return dtBuildDate;
        }

        // Returns the folder where the options file is stored. Creates it if it does not exist.
        public static string AppDataFolder()
        {
            // Per-user roaming application data path plus the folder name; created on demand.
            string strPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), BRIREREN);
            if (!Directory.Exists(strPath))
            {
                try
                {
                    Directory.CreateDirectory(strPath);
                }
                catch (Exception objException)
                {
                    // An empty string signals that the folder could not be created, and callers
                    // combine paths with it as it is.
                    return string.Empty;
                }
            }

            return strPath;
        }

        // Returns the folder where exceptions are logged. Creates it if it does not exist.
        public static string ExceptionLogFolder()
        {
            // Nested under AppDataFolder(), so when that returns an empty string this becomes a
            // relative "exceptions" path.
            string strPath = Path.Combine(AppDataFolder(), EXCEPTION_LOG_FOLDER);
            if (!Directory.Exists(strPath))
            {
                try
                {
                    Directory.CreateDirectory(strPath);
                }
                catch (Exception objException)
                {
                    return string.Empty;
                }
            }

            return strPath;
        }

        /// <summary>
        /// Builds the all-users path only; unlike the per-user folders it is not created here.
        /// </summary>
        public static string CommonAppDataFolder()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), BRIREREN);
        }

        /// <summary>
        /// Any exception, including failure to load the options or a null config object, yields
        /// defaultValue, as does a missing property.
        /// </summary>
        public static bool GetUnhandledExceptionBooleanOption(string optionName, bool defaultValue)
        {
            try
            {
                var prop = Options.UnhandledExceptionManagerConfig.GetType().GetProperty(optionName);
                if (prop != null)
                {
                    var optionValue = prop.GetValue(Options.UnhandledExceptionManagerConfig, null);
                    // A property that exists but is not a bool also yields defaultValue.
                    if (optionValue is Boolean)
                        return Conversions.ToBoolean(optionValue);
                }
            }
            catch (Exception ex)
            {
            }
            return defaultValue;
        }

        /// <summary>
        /// Works like the Boolean getter, but an empty string counts as unset and gives
        /// defaultValue.
        /// </summary>
        public static string GetUnhandledExceptionStringOption(string optionName, string defaultValue)
        {
            try
            {
                var prop = Options.UnhandledExceptionManagerConfig.GetType().GetProperty(optionName);
                if (prop != null)
                {
                    var optionValue = prop.GetValue(Options.UnhandledExceptionManagerConfig, null);
                    if (optionValue is String && optionValue.ToString().Length > 0)
                        return Conversions.ToString(optionValue);
                }
            }
            catch (Exception ex)
            {
            }
            return defaultValue;
        }
        #endregion
    }
}
