using System;
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;

namespace HtmlEditor
{
    /// <summary>
    /// The toolbar's font name box: PopulateFonts lists the font families installed on the machine.
    /// </summary>
    public class ToolStripFontComboBox : ToolStripComboBox
    {
        public void PopulateFonts()
        {
            string text = Text;
            BeginUpdate();
            try
            {
                Items.Clear();
                using (InstalledFontCollection fonts = new InstalledFontCollection())
                {
                    foreach (FontFamily family in fonts.Families)
                        Items.Add(family.Name);
                }
            }
            finally
            {
                EndUpdate();
            }
            Text = text;
        }
    }
}
