/*
 * Holds four key bindings as text attributes, defaulting to F10, F11, Control + F10 and Control +
 * F11. Nothing here parses or checks them, so any text is stored as given.
 */
using System.Configuration;

namespace ConfigManager
{
    public class Hotkeys : ConfigurationElement
    {
        private Hotkeys() { }

        /// <summary>
        /// Defaults apply only when the attribute is absent. A first Open writes all of them to the
        /// file because the section is saved in Full mode.
        /// </summary>
        [ConfigurationProperty("GenerateDocument", DefaultValue = "F10")]
        public string GenerateDocument
        {
            get
            {
                return (string)base["GenerateDocument"];
            }
            set
            {
                base["GenerateDocument"] = value;
            }
        }

        [ConfigurationProperty("DragDropCapturedItems", DefaultValue = "F11")]
        public string DragDropCapturedItems
        {
            get
            {
                return (string)base["DragDropCapturedItems"];
            }
            set
            {
                base["DragDropCapturedItems"] = value;
            }
        }

        /// <summary>
        /// Key combinations are plain strings, and the spacing in the default text is kept exactly
        /// as written.
        /// </summary>
        [ConfigurationProperty("CaptureImage", DefaultValue = "Control + F10")]
        public string CaptureImage
        {
            get
            {
                return (string)base["CaptureImage"];
            }
            set
            {
                base["CaptureImage"] = value;
            }
        }

        [ConfigurationProperty("ImageToClipboard", DefaultValue = "Control + F11")]
        public string ImageToClipboard
        {
            get
            {
                return (string)base["ImageToClipboard"];
            }
            set
            {
                base["ImageToClipboard"] = value;
            }
        }
    }
}
