/*
 * Holds general settings: two strings that are empty by default and one bool flag that defaults to
 * true, each stored as an attribute through the base indexer.
 */
using System.Configuration;

namespace ConfigManager
{
    public class General : ConfigurationElement
    {
        private General() { }

        [ConfigurationProperty("RootFolder", DefaultValue = "")]
        public string RootFolder
        {
            get
            {
                return (string)base["RootFolder"];
            }
            set
            {
                base["RootFolder"] = value;
            }
        }

        [ConfigurationProperty("HtmlTemplate", DefaultValue = "")]
        public string HtmlTemplate
        {
            get
            {
                return (string)base["HtmlTemplate"];
            }
            set
            {
                base["HtmlTemplate"] = value;
            }
        }

        /// <summary>
        /// The default is the text True, converted to bool for the property type, so an absent
        /// attribute reads as true.
        /// </summary>
        [ConfigurationProperty("ShowInfoForCapture", DefaultValue = "True")]
        public bool ShowInfoForCapture
        {
            get
            {
                return (bool)base["ShowInfoForCapture"];
            }
            set
            {
                base["ShowInfoForCapture"] = value;
            }
        }
    }
}
