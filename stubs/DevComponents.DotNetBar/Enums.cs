// Stand-in for DevComponents.DotNetBar: the task dialog enumerations the suite uses.
using System;

namespace DevComponents.DotNetBar
{
    /// <summary>The button that closed a task dialog.</summary>
    public enum eTaskDialogResult { None, Ok, Yes, No, Cancel }

    /// <summary>The picture shown beside the dialog header.</summary>
    public enum eTaskDialogIcon { Error, Information, Question, ErrorMessage, Delicious, Delete, ShieldError }

    /// <summary>The buttons of a task dialog; values combine with |.</summary>
    [Flags]
    public enum eTaskDialogButton
    {
        Ok = 1,
        Yes = 2,
        No = 4,
        Cancel = 8,
        YesNo = Yes | No,
        CustomYesNoCancel = Yes | No | Cancel
    }

    /// <summary>The colour scheme of the dialog.</summary>
    public enum eTaskDialogBackgroundColor { Default }
}
