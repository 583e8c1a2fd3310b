// Stand-in for DevComponents.DotNetBar: a command shown in a task dialog (here as its check box).
namespace DevComponents.DotNetBar
{
    public class Command
    {
        /// <summary>The caption shown for the command.</summary>
        public string Text { get; set; }

        /// <summary>The check state; the dialog writes it back when it closes.</summary>
        public bool Checked { get; set; }
    }
}
