// Stand-in for DevComponents.DotNetBar: the task dialog, here a plain Windows Forms dialog that shows
// the header, the text (its <br/> and <font> markup made readable), the check box command and the
// buttons, and returns the button pressed.
using System;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public static class TaskDialog
    {
        public static eTaskDialogResult Show(TaskDialogInfo info)
        {
            return Show(null, info);
        }

        public static eTaskDialogResult Show(IWin32Window owner, TaskDialogInfo info)
        {
            using (TaskDialogForm form = new TaskDialogForm(info))
            {
                if (owner != null)
                    form.ShowDialog(owner);
                else
                    form.ShowDialog();
                if (info.CheckBoxCommand != null)
                    info.CheckBoxCommand.Checked = form.CommandChecked;
                return form.Result;
            }
        }

        /// <summary>
        /// Turns the dialog markup into plain text: &lt;br/&gt; becomes a line break, other tags are
        /// dropped, entities are decoded and any line-break pair becomes one line break.
        /// </summary>
        internal static string MarkupToText(string markup)
        {
            if (string.IsNullOrEmpty(markup)) return string.Empty;
            string text = markup.Replace("\r\n", "\n").Replace("\n\r", "\n").Replace("\r", "\n");
            text = Regex.Replace(text, @"<br\s*/?>", "\n", RegexOptions.IgnoreCase);
            // Only these tags are removed, and their formatting is lost; any other tag stays in
            // the shown text as written. DotNetBar instead renders its text markup, such as bold,
            // font colours and links.
            text = Regex.Replace(text, @"</?(font|b|i|u|span|div|a)(\s[^>]*)?>", "", RegexOptions.IgnoreCase);
            text = System.Net.WebUtility.HtmlDecode(text);
            return text.Replace("\n", Environment.NewLine);
        }
    }

    internal class TaskDialogForm : Form
    {
        public eTaskDialogResult Result = eTaskDialogResult.None;
        private readonly CheckBox _commandBox;

        public bool CommandChecked
        {
            get { return _commandBox != null && _commandBox.Checked; }
        }

        public TaskDialogForm(TaskDialogInfo info)
        {
            Text = info.Title ?? string.Empty;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            BackColor = SystemColors.Window;

            TableLayoutPanel layout = new TableLayoutPanel();
            layout.AutoSize = true;
            layout.ColumnCount = 2;
            layout.Padding = new Padding(12);
            layout.Dock = DockStyle.Fill;
            Controls.Add(layout);

            PictureBox picture = new PictureBox();
            picture.Image = IconFor(info.TaskDialogIcon).ToBitmap();
            picture.SizeMode = PictureBoxSizeMode.AutoSize;
            picture.Margin = new Padding(0, 0, 12, 0);
            layout.Controls.Add(picture, 0, 0);

            int row = 0;
            if (!string.IsNullOrEmpty(info.Header))
            {
                Label header = NewLabel(TaskDialog.MarkupToText(info.Header));
                header.Font = new Font(Font.FontFamily, Font.Size + 3, FontStyle.Bold);
                header.ForeColor = Color.Navy;
                header.Margin = new Padding(0, 0, 0, 8);
                layout.Controls.Add(header, 1, row++);
            }
            Label text = NewLabel(TaskDialog.MarkupToText(info.Text));
            text.Name = "text";
            layout.Controls.Add(text, 1, row++);

            if (info.CheckBoxCommand != null)
            {
                _commandBox = new CheckBox();
                _commandBox.Text = info.CheckBoxCommand.Text;
                _commandBox.Checked = info.CheckBoxCommand.Checked;
                _commandBox.AutoSize = true;
                _commandBox.Margin = new Padding(0, 10, 0, 0);
                layout.Controls.Add(_commandBox, 1, row++);
            }

            layout.SetRowSpan(picture, row);   // the icon beside the rows above the buttons

            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.AutoSize = true;
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Anchor = AnchorStyles.Right;
            buttons.Margin = new Padding(0, 14, 0, 0);
            layout.Controls.Add(buttons, 0, row);
            layout.SetColumnSpan(buttons, 2);

            // Right to left: Cancel, No, Yes, OK, so they read OK, Yes, No, Cancel.
            eTaskDialogButton wanted = info.DialogButtons;
            if (wanted == 0) wanted = eTaskDialogButton.Ok;
            Button first = null;
            eTaskDialogResult closeResult = eTaskDialogResult.None;
            if ((wanted & eTaskDialogButton.Cancel) != 0)
            {
                CancelButton = AddButton(buttons, "Cancel", eTaskDialogResult.Cancel, ref first);
                closeResult = eTaskDialogResult.Cancel;
            }
            if ((wanted & eTaskDialogButton.No) != 0)
                AddButton(buttons, "No", eTaskDialogResult.No, ref first);
            if ((wanted & eTaskDialogButton.Yes) != 0)
                AddButton(buttons, "Yes", eTaskDialogResult.Yes, ref first);
            if ((wanted & eTaskDialogButton.Ok) != 0)
            {
                Button ok = AddButton(buttons, "OK", eTaskDialogResult.Ok, ref first);
                if (CancelButton == null && wanted == eTaskDialogButton.Ok)
                {
                    CancelButton = ok;
                    closeResult = eTaskDialogResult.Ok;
                }
            }
            // The title bar's close box is offered only where Escape has a button to press (Cancel,
            // or OK when it stands alone), and closing there gives that button's result.
            ControlBox = CancelButton != null;
            FormClosing += delegate { if (Result == eTaskDialogResult.None) Result = closeResult; };
            AcceptButton = first;
            ActiveControl = first;
        }

        private Button AddButton(FlowLayoutPanel panel, string caption, eTaskDialogResult result, ref Button first)
        {
            Button b = new Button();
            b.Text = caption;
            b.Name = caption;
            b.Click += delegate { Result = result; Close(); };
            panel.Controls.Add(b);
            // Added right to left, so the last one added is the leftmost: the default button.
            first = b;
            return b;
        }

        private static Label NewLabel(string text)
        {
            Label l = new Label();
            l.AutoSize = true;
            l.MaximumSize = new Size(420, 0);
            l.UseMnemonic = false;
            l.Text = text;
            return l;
        }

        private static Icon IconFor(eTaskDialogIcon icon)
        {
            switch (icon)
            {
                case eTaskDialogIcon.Information: return SystemIcons.Information;
                case eTaskDialogIcon.Question: return SystemIcons.Question;
                case eTaskDialogIcon.Delicious:
                case eTaskDialogIcon.Delete: return SystemIcons.Warning;
                case eTaskDialogIcon.ShieldError: return SystemIcons.Shield;
                default: return SystemIcons.Error;
            }
        }
    }
}
