/*
 * Lists the icons a caller can pass to InputBox.Show.
 */
#region ' Namespaces

using System.Windows.Forms;
using DevComponents.DotNetBar;

#endregion

namespace lorbetec
{
	#region ' Members

	public enum InputBoxIcon { None, Error, Exclamation, Information, Question, Flag, QuestionFolder }

	#endregion

}
