// Stand-in for DevComponents.DotNetBar: what a task dialog shows.
using System.Drawing;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// The suite passes null for the radio button and command button lists, so this stand-in
    /// shows neither; the check box command, the footer text and the rest are shown.
    /// </summary>
    public class TaskDialogInfo
    {
        public string Title;
        public eTaskDialogIcon TaskDialogIcon;
        public string Header;
        public string Text;
        public eTaskDialogButton DialogButtons;
        public eTaskDialogBackgroundColor DialogColor;
        public Command CheckBoxCommand;
        public string FooterText;
        public Image FooterImage;

        public TaskDialogInfo(string title, eTaskDialogIcon taskDialogIcon, string header, string text,
                              eTaskDialogButton dialogButtons)
            : this(title, taskDialogIcon, header, text, dialogButtons, eTaskDialogBackgroundColor.Default,
                   null, null, null, null, null)
        {
        }

        public TaskDialogInfo(string title, eTaskDialogIcon taskDialogIcon, string header, string text,
                              eTaskDialogButton dialogButtons, eTaskDialogBackgroundColor dialogColor,
                              Command[] radioButtons, Command[] buttons, Command checkBoxCommand,
                              string footerText, Image footerImage)
        {
            Title = title;
            TaskDialogIcon = taskDialogIcon;
            Header = header;
            Text = text;
            DialogButtons = dialogButtons;
            DialogColor = dialogColor;
            CheckBoxCommand = checkBoxCommand;
            FooterText = footerText;
            FooterImage = footerImage;
        }
    }
}
