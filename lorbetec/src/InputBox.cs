/*
 * Shows a modal dialog that collects one line of text. Show builds the form through the private
 * constructor, runs it, and returns the text box contents only when the dialog closes with OK; the
 * using block disposes the form afterwards. The constructor uses a two-column table: an optional
 * system icon in column 0, and the prompt, caption, text box and buttons stacked in column 1. The
 * prompt first passes through MarkupToText, which turns the markup into plain text with platform
 * line breaks.
 */
using System;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace lorbetec
{
    /// <summary>
    /// A dialog that asks for one line of text.
    /// </summary>
    public class InputBox : Form
    {
        private readonly TextBox _textBox = new TextBox();

        /// <summary>
        /// Shows the prompt (its &lt;br/&gt; and &lt;font&gt; markup made readable) above a text box
        /// that holds defaultValue and is captioned with label.
        /// </summary>
        /// <returns>The text entered, or null when the user cancels.</returns>
        public static string Show(string prompt, string title, string defaultValue, string label, InputBoxIcon icon)
        {
            using (InputBox box = new InputBox(prompt, title, defaultValue, label, icon))
            {
                // Enter triggers OK through AcceptButton and Esc triggers Cancel; closing the
                // window any other way also yields a non-OK result, so the caller gets null.
                return box.ShowDialog() == DialogResult.OK ? box._textBox.Text : null;
            }
        }

        private InputBox(string prompt, string title, string defaultValue, string label, InputBoxIcon icon)
        {
            Text = title ?? string.Empty;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            AutoSize = true;
            // The form shrinks or grows to whatever size the table needs, which is why no explicit
            // size is set.
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            TableLayoutPanel layout = new TableLayoutPanel();
            layout.AutoSize = true;
            layout.ColumnCount = 2;
            layout.Padding = new Padding(12);
            layout.Dock = DockStyle.Fill;
            Controls.Add(layout);

            Icon picture = IconFor(icon);
            if (picture != null)
            {
                PictureBox pictureBox = new PictureBox();
                pictureBox.Image = picture.ToBitmap();
                pictureBox.SizeMode = PictureBoxSizeMode.AutoSize;
                pictureBox.Margin = new Padding(0, 0, 12, 0);
                layout.Controls.Add(pictureBox, 0, 0);
            }

            Label promptLabel = new Label();
            promptLabel.AutoSize = true;
            // A height of 0 means no height limit, so a long prompt wraps at 400 pixels and grows
            // downward.
            promptLabel.MaximumSize = new Size(400, 0);
            // Ampersands in the prompt are shown literally instead of being taken as mnemonic
            // markers.
            promptLabel.UseMnemonic = false;
            promptLabel.Text = MarkupToText(prompt);
            promptLabel.Margin = new Padding(0, 0, 0, 10);
            layout.Controls.Add(promptLabel, 1, 0);

            Label textLabel = new Label();
            textLabel.AutoSize = true;
            textLabel.Text = label ?? string.Empty;
            layout.Controls.Add(textLabel, 1, 1);

            _textBox.Text = defaultValue ?? string.Empty;
            _textBox.Width = 360;
            layout.Controls.Add(_textBox, 1, 2);

            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.AutoSize = true;
            // Controls flow from the right, so Cancel, added first, ends up rightmost with OK to
            // its left.
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Anchor = AnchorStyles.Right;
            buttons.Margin = new Padding(0, 12, 0, 0);
            Button cancel = new Button();
            cancel.Text = "Cancel";
            cancel.DialogResult = DialogResult.Cancel;
            Button ok = new Button();
            ok.Text = "OK";
            ok.DialogResult = DialogResult.OK;
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            layout.Controls.Add(buttons, 1, 3);

            AcceptButton = ok;
            CancelButton = cancel;
            ActiveControl = _textBox;
            // The default value starts selected, so typing replaces it.
            _textBox.SelectAll();
        }

        /// <summary>
        /// Any value without a case here returns null, and the constructor then adds no picture
        /// box.
        /// </summary>
        private static Icon IconFor(InputBoxIcon icon)
        {
            switch (icon)
            {
                case InputBoxIcon.Error: return SystemIcons.Error;
                case InputBoxIcon.Exclamation: return SystemIcons.Exclamation;
                case InputBoxIcon.Information:
                case InputBoxIcon.Flag: return SystemIcons.Information;
                case InputBoxIcon.Question:
                case InputBoxIcon.QuestionFolder: return SystemIcons.Question;
                default: return null;
            }
        }

        private static string MarkupToText(string markup)
        {
            if (string.IsNullOrEmpty(markup)) return string.Empty;
            // Matches <br>, <br/> and <br /> in any letter case.
            string text = Regex.Replace(markup, @"<br\s*/?>", "\n", RegexOptions.IgnoreCase);
            // Removes opening and closing font tags with any attributes but keeps their inner
            // text, so "<font color=red>Hi</font>" becomes "Hi".
            text = Regex.Replace(text, @"</?font(\s[^>]*)?>", "", RegexOptions.IgnoreCase);
            // Decoding runs after tag removal, so an escaped &lt;br&gt; ends up as literal text
            // rather than a line break.
            text = System.Net.WebUtility.HtmlDecode(text);
            // Listing "\r\n" and "\n\r" before the single characters makes each pair one break
            // rather than two.
            return Regex.Replace(text, "\r\n|\n\r|\r|\n", Environment.NewLine);
        }
    }
}
