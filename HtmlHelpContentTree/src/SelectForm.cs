/*
 * Dialog that lists topic strings for the user to pick one. The caller adds entries with AddTopic,
 * can preselect the first with SelectFirstTopic and shows the dialog. On OK it reads the choice
 * with SelectedTopic or SelectedTopicIndex.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// Lets the user choose one of several topics of an index keyword.
	/// </summary>
	public class SelectForm : Form
	{
		private ListBox lstTopics;
		private Button btnOK;
		private Button btnCancel;

		public SelectForm()
		{
			lstTopics = new ListBox();
			btnOK = new Button();
			btnCancel = new Button();

			lstTopics.Name = "lstTopics";
			lstTopics.BackColor = SystemColors.Window;
			lstTopics.SetBounds(12, 12, 360, 160);
			lstTopics.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			// Double-click closes the dialog with OK only when a row is selected.
			lstTopics.DoubleClick += delegate { if (lstTopics.SelectedIndex >= 0) { DialogResult = DialogResult.OK; Close(); } };

			btnOK.Name = "btnOK";
			btnOK.Text = "&Display";
			btnOK.DialogResult = DialogResult.OK;
			btnOK.SetBounds(216, 182, 75, 23);
			btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

			btnCancel.Name = "btnCancel";
			btnCancel.Text = "Cancel";
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.SetBounds(297, 182, 75, 23);
			btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

			Text = "Topics Found";
			ClientSize = new Size(384, 217);
			FormBorderStyle = FormBorderStyle.SizableToolWindow;
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			Controls.AddRange(new Control[] { lstTopics, btnOK, btnCancel });
		}

		public void AddTopic(string topic)
		{
			lstTopics.Items.Add(topic);
		}

		public void SelectFirstTopic()
		{
			if (lstTopics.Items.Count > 0) lstTopics.SelectedIndex = 0;
		}

		/// <summary>The chosen topic, or "" when none is chosen.</summary>
		public string SelectedTopic()
		{
			// AddTopic adds only strings, so the cast holds.
			return lstTopics.SelectedIndex < 0 ? string.Empty : (string)lstTopics.SelectedItem;
		}

		public int SelectedTopicIndex()
		{
			// With no selection SelectedIndex is -1 and is returned as 0, so the result is a valid
			// index whenever the list has any entry.
			return Math.Max(lstTopics.SelectedIndex, 0);
		}
	}
}
