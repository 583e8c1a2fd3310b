/*
 * Holds the settings for handling unhandled exceptions: a recipient, contact text and three bool
 * flags, each stored as an attribute through the base indexer.
 */
using System.Configuration;

namespace ConfigManager
{
    public class UnhandledExceptionManager : ConfigurationElement
    {
        private UnhandledExceptionManager() { }

        /// <summary>
        /// The recipient default is fixed text, and nothing here checks the form of the address.
        /// </summary>
        [ConfigurationProperty("EmailTo", DefaultValue = "support@vendor.example")]
        public string EmailTo
        {
            get
            {
                return (string)base["EmailTo"];
            }
            set
            {
                base["EmailTo"] = value;
            }
        }

        [ConfigurationProperty("ContactInfo", DefaultValue = "")]
        public string ContactInfo
        {
            get
            {
                return (string)base["ContactInfo"];
            }
            set
            {
                base["ContactInfo"] = value;
            }
        }

        /// <summary>
        /// Bool defaults are given as text and converted. IgnoreDebug reads false, while
        /// LogToEventLog and KillAppOnException read true when their attributes are absent.
        /// </summary>
        [ConfigurationProperty("IgnoreDebug", DefaultValue = "False")]
        public bool IgnoreDebug
        {
            get
            {
                return (bool)base["IgnoreDebug"];
            }
            set
            {
                base["IgnoreDebug"] = value;
            }
        }

        [ConfigurationProperty("LogToEventLog", DefaultValue = "True")]
        public bool LogToEventLog
        {
            get
            {
                return (bool)base["LogToEventLog"];
            }
            set
            {
                base["LogToEventLog"] = value;
            }
        }

        /// <summary>
        /// A first Open writes all five values, defaults included, because the section is saved in
        /// Full mode.
        /// </summary>
        [ConfigurationProperty("KillAppOnException", DefaultValue = "True")]
        public bool KillAppOnException
        {
            get
            {
                return (bool)base["KillAppOnException"];
            }
            set
            {
                base["KillAppOnException"] = value;
            }
        }
    }
}
