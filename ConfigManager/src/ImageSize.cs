/*
 * Holds three integer image settings, MaximumHeight 480, MaximumWidth 640 and Resize 100 by
 * default, using one-line accessors over the base indexer.
 */
using System.Configuration;

namespace ConfigManager
{
    public class ImageSize : ConfigurationElement
    {
        private ImageSize() { }

        /// <summary>
        /// Integer defaults are given as numbers, so the cast in each getter matches the stored
        /// type directly.
        /// </summary>
        [ConfigurationProperty("MaximumHeight", DefaultValue = 480)]
        public int MaximumHeight
        {
            get { return (int)base["MaximumHeight"]; }
            set { base["MaximumHeight"] = value; }
        }

        [ConfigurationProperty("MaximumWidth", DefaultValue = 640)]
        public int MaximumWidth
        {
            get { return (int)base["MaximumWidth"]; }
            set { base["MaximumWidth"] = value; }
        }

        [ConfigurationProperty("Resize", DefaultValue = 100)]
        public int Resize
        {
            get { return (int)base["Resize"]; }
            set { base["Resize"] = value; }
        }
    }
}
