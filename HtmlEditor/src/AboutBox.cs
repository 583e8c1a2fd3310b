using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace HtmlEditor
{
    /// <summary>
    /// Help About: title, product, version, copyright, company and description, all read from the
    /// assembly's attributes.
    /// </summary>
    public class AboutBox : Form
    {
        private readonly Label labelProductName = new Label();
        private readonly Label labelVersion = new Label();
        private readonly Label labelCopyright = new Label();
        private readonly Label labelCompanyName = new Label();
        private readonly TextBox textBoxDescription = new TextBox();
        private readonly Button okButton = new Button();

        public AboutBox()
        {
            Assembly assembly = Assembly.GetExecutingAssembly();
            Text = "About " + Program.Title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(400, 230);

            labelProductName.Text = Attribute<AssemblyProductAttribute>(assembly, a => a.Product);
            labelVersion.Text = "Version " + assembly.GetName().Version;
            labelCopyright.Text = Attribute<AssemblyCopyrightAttribute>(assembly, a => a.Copyright);
            labelCompanyName.Text = Attribute<AssemblyCompanyAttribute>(assembly, a => a.Company);
            textBoxDescription.Text = Attribute<AssemblyDescriptionAttribute>(assembly, a => a.Description);

            int y = 12;
            foreach (Label l in new[] { labelProductName, labelVersion, labelCopyright, labelCompanyName })
            {
                l.SetBounds(12, y, 376, 20);
                y += 26;
            }
            textBoxDescription.Multiline = true;
            textBoxDescription.ReadOnly = true;
            textBoxDescription.ScrollBars = ScrollBars.Vertical;
            textBoxDescription.SetBounds(12, y, 376, 80);
            okButton.Text = "&OK";
            okButton.DialogResult = DialogResult.OK;
            okButton.SetBounds(313, 196, 75, 24);
            AcceptButton = CancelButton = okButton;
            Controls.AddRange(new Control[] { labelProductName, labelVersion, labelCopyright, labelCompanyName, textBoxDescription, okButton });
        }

        private static string Attribute<T>(Assembly assembly, Func<T, string> value) where T : Attribute
        {
            object[] attributes = assembly.GetCustomAttributes(typeof(T), false);
            return attributes.Length == 0 ? string.Empty : value((T)attributes[0]);
        }
    }
}
