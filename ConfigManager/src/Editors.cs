/*
 * Holds two editor settings as string attributes, both empty by default, read and written through
 * the base indexer under the same names that BaseConfigurationSection.Save copies field by field.
 */
using System.Configuration;

namespace ConfigManager
{
    public class Editors : ConfigurationElement
    {
        private Editors() { }

        [ConfigurationProperty("ImageEditor", DefaultValue = "")]
        public string ImageEditor
        {
            get
            {
                return (string)base["ImageEditor"];
            }
            set
            {
                base["ImageEditor"] = value;
            }
        }

        [ConfigurationProperty("HTMLEditor", DefaultValue = "")]
        public string HTMLEditor
        {
            get
            {
                return (string)base["HTMLEditor"];
            }
            set
            {
                base["HTMLEditor"] = value;
            }
        }
    }
}
