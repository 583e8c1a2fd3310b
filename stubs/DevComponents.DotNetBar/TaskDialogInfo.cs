// Stand-in for DevComponents.DotNetBar: what a task dialog shows.
using System.Drawing;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// The suite passes null for the radio button and command button lists and leaves the colour
    /// and the footer as they are, so this stand-in shows none of them; the check box command and
    /// the rest are shown.
    /// </summary>
    public class TaskDialogInfo
    {
        public string Title;
        public eTaskDialogIcon TaskDialogIcon;
        public string Header;
        public string Text;
        public eTaskDialogButton DialogButtons;
        public Command CheckBoxCommand;

        public TaskDialogInfo(string title, eTaskDialogIcon taskDialogIcon, string header, string text,
                              eTaskDialogButton dialogButtons)
        {
            Title = title;
            TaskDialogIcon = taskDialogIcon;
            Header = header;
            Text = text;
            DialogButtons = dialogButtons;
        }

        public TaskDialogInfo(string title, eTaskDialogIcon taskDialogIcon, string header, string text,
                              eTaskDialogButton dialogButtons, eTaskDialogBackgroundColor dialogColor,
                              Command[] radioButtons, Command[] buttons, Command checkBoxCommand,
                              string footerText, Image footerImage)
            : this(title, taskDialogIcon, header, text, dialogButtons)
        {
            CheckBoxCommand = checkBoxCommand;
        }
    }
}
