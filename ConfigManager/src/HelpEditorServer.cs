/*
 * Holds the server address and port settings, defaulting to the loopback address and port 5000,
 * stored as attributes through the base indexer.
 */
using System.Configuration;

namespace ConfigManager
{
    public class HelpEditorServer : ConfigurationElement
    {
        private HelpEditorServer() { }

        [ConfigurationProperty("IP", DefaultValue = "127.0.0.1")]
        public string IP
        {
            get
            {
                return (string)base["IP"];
            }
            set
            {
                base["IP"] = value;
            }
        }

        [ConfigurationProperty("Port", DefaultValue = 5000)]
        public int Port
        {
            get
            {
                return (int)base["Port"];
            }
            set
            {
                base["Port"] = value;
            }
        }

        /// <summary>
        /// This is a nested type, not a property, so it is neither stored in the file nor copied on
        /// save.
        /// </summary>
        public enum Commands
        {
            OpenHtmlFile            
        }
    }
}
