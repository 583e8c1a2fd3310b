/*
 * Defines the top-level settings section, opened and saved through
 * BaseConfigurationSection<Options> under the name Options. Eight nested elements, each under its
 * own attribute name, group the settings, and saving copies into them field by field. Static
 * arrays supply the image format labels and the default file name placeholders. Storing's defaults
 * repeat one entry from each array.
 */
using System;
using System.Configuration;

namespace ConfigManager
{
    public class Options : BaseConfigurationSection<Options>
    {
        /// <summary>
        /// The list below is built from these constants. Storing.DefaultFileName's default is a
        /// separate literal equal to the first one, so changing one does not change the other.
        /// </summary>
        public const string DefaultFileName_TopObjectName = "[Top Object Name]";
        public const string DefaultFileName_YYYYMMDD = "[YYYYMMDD]";
        public const string DefaultFileName_hhmmss = "[hhmmss]";

        private static readonly Options defaultInstance = new Options();

        /// <summary>
        /// The fourth label equals Storing.ImageFormat's default, but the two are separate
        /// literals.
        /// </summary>
        private static string[] _imageFormats = new string[]
            {
                "Windows Bitmap (*.bmp)",
                "JPG/JPEG Format (*.jpg)",
                "Compuserve GIF (*.gif)",
                "Portable Network Graphics (*.png)",
                "Tagged Image File Format (*.tif)"
            };

        private static string[] _defaultFileNames = new string[]
            {
                DefaultFileName_TopObjectName,
                DefaultFileName_YYYYMMDD,
                DefaultFileName_hhmmss
            };

        /// <summary>
        /// Returns the array itself, so changes to its entries are seen by every later caller.
        /// </summary>
        public static string[] ImageFormats
        {
            get { return _imageFormats; }
        }
        
        public static string[] DefaultFileNames
        {
            get { return _defaultFileNames; }
        }

        /// <summary>
        /// This property and the seven below are what Save recurses into, matched by its
        /// ConfigurationElement type check.
        /// </summary>
        [ConfigurationProperty("Hotkeys")]
        public Hotkeys HotkeysConfig
        {
            get { return (Hotkeys)base["Hotkeys"]; }
            set { base["Hotkeys"] = value; }
        }

        [ConfigurationProperty("ImageSize")]
        public ImageSize ImageSizeConfig
        {
            get { return (ImageSize)base["ImageSize"]; }
            set { base["ImageSize"] = value; }
        }

        [ConfigurationProperty("Editors")]
        public Editors EditorsConfig
        {
            get { return (Editors)base["Editors"]; }
            set { base["Editors"] = value; }
        }

        [ConfigurationProperty("UnhandledExceptionManager")]
        public UnhandledExceptionManager UnhandledExceptionManagerConfig
        {
            get { return (UnhandledExceptionManager)base["UnhandledExceptionManager"]; }
            set { base["UnhandledExceptionManager"] = value; }
        }

        [ConfigurationProperty("General")]
        public General GeneralConfig
        {
            get { return (General)base["General"]; }
            set { base["General"] = value; }
        }

        [ConfigurationProperty("Storing")]
        public Storing StoringConfig
        {
            get { return (Storing)base["Storing"]; }
            set { base["Storing"] = value; }
        }

        [ConfigurationProperty("DocType")]
        public DocType DocTypeConfig
        {
            get { return (DocType)base["DocType"]; }
            set { base["DocType"] = value; }
        }

        [ConfigurationProperty("HelpEditorServer")]
        public HelpEditorServer HelpEditorServerConfig
        {
            get { return (HelpEditorServer)base["HelpEditorServer"]; }
            set { base["HelpEditorServer"] = value; }
        }
    }
}
