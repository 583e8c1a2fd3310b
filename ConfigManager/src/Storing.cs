/*
 * Holds the file storing settings: a default file name, two folders, an image format and an
 * automatic naming flag. Each is an attribute read and written through the base indexer.
 */
using System;
using System.Configuration;

namespace ConfigManager
{
    public class Storing : ConfigurationElement
    {
        private Storing() { }

        /// <summary>
        /// The default is the same text as Options.DefaultFileName_TopObjectName, written as a
        /// separate literal.
        /// </summary>
        [ConfigurationProperty("DefaultFileName", DefaultValue = "[Top Object Name]")]
        public string DefaultFileName
        {
            get
            {
                return (string)base["DefaultFileName"];
            }
            set
            {
                base["DefaultFileName"] = value;
            }
        }

        [ConfigurationProperty("ImageFolder", DefaultValue = "images")]
        public string ImageFolder
        {
            get
            {
                return (string)base["ImageFolder"];
            }
            set
            {
                base["ImageFolder"] = value;
            }
        }

        /// <summary>
        /// The default equals the fourth entry of Options.ImageFormats. Nothing here checks a
        /// stored value against that list.
        /// </summary>
        [ConfigurationProperty("ImageFormat", DefaultValue = "Portable Network Graphics (*.png)")]
        public string ImageFormat
        {
            get
            {
                return (string)base["ImageFormat"];
            }
            set
            {
                base["ImageFormat"] = value;
            }
        }

        [ConfigurationProperty("TextFolder", DefaultValue = "")]
        public string TextFolder
        {
            get
            {
                return (string)base["TextFolder"];
            }
            set
            {
                base["TextFolder"] = value;
            }
        }

        /// <summary>
        /// The text False is converted to bool, so automatic naming is off unless the file says
        /// otherwise.
        /// </summary>
        [ConfigurationProperty("AutomaticNameEnabled", DefaultValue = "False")]
        public bool AutomaticNameEnabled
        {
            get
            {
                return (bool)base["AutomaticNameEnabled"];
            }
            set
            {
                base["AutomaticNameEnabled"] = value;
            }
        }
    }
}
