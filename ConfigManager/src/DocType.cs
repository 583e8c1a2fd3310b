/*
 * Holds document type defaults as two attributes, read and written through the base indexer under
 * their attribute names.
 */
using System.Configuration;

namespace ConfigManager
{
    public class DocType : ConfigurationElement
    {
        private DocType() { }

        [ConfigurationProperty("DefaultDocType", DefaultValue = "strict")]
        public string DefaultDocType
        {
            get
            {
                return (string)base["DefaultDocType"];
            }
            set
            {
                base["DefaultDocType"] = value;
            }
        }

        /// <summary>
        /// The default is given as text, and the configuration property converts it to bool.
        /// </summary>
        [ConfigurationProperty("DefaultUseXhtml", DefaultValue = "false")]
        public bool DefaultUseXhtml
        {
            get
            {
                return (bool)base["DefaultUseXhtml"];
            }
            set
            {
                base["DefaultUseXhtml"] = value;
            }
        }
    }
}
