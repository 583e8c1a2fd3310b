/*
 * Dialog that collects a page title and, unless renameOnly is set, a page file name and a
 * template. The file name follows the title until the user types in it or a caller sets
 * EditTextPage. UpdateOK enables OK only when the required fields are filled. Template paths are
 * kept in _templates and shown by file name after a "(none)" entry, so combo index i+1 stands for
 * _templates[i].
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// Asks for the title, the file name and the template of a new page; with renameOnly, for the
	/// title alone.
	/// </summary>
	public class NewPageForm : Form
	{
		private TextBox txtTitle;
		private TextBox txtPage;
		private ComboBox cboTemplate;
		private Button btnOK;
		private Button btnCancel;
		private string[] _templates = new string[0];
		/// <summary>
		/// True once the file name was typed or set from outside. From then on, title changes leave
		/// the name alone.
		/// </summary>
		private bool _pageTyped;
		private bool _renameOnly;

		public NewPageForm() : this(false)
		{
		}

		public NewPageForm(bool renameOnly)
		{
			_renameOnly = renameOnly;
			txtTitle = new TextBox();
			txtPage = new TextBox();
			cboTemplate = new ComboBox();
			btnOK = new Button();
			btnCancel = new Button();

			AddRow("&Title:", txtTitle, 12);
			txtTitle.Name = "txtTitle";
			txtTitle.TextChanged += delegate
			{
				// Until the user types a file name, it follows the title.
				if (!_pageTyped && !renameOnly)
					txtPage.Text = txtTitle.Text.Trim().Length == 0 ? "" : txtTitle.Text.Trim().Replace(' ', '_') + ".htm";
				UpdateOK();
			};

			// y is the top of the last row: 12 with renameOnly, otherwise 72 after two rows 30
			// apart. The buttons sit at y + 36 and the client height is y + 71, which is 83 or
			// 143.
			int y = 12;
			if (!renameOnly)
			{
				AddRow("&Page file:", txtPage, y += 30);
				txtPage.Name = "txtPage";
				// KeyPress fires for typing but not when the title handler sets the text, so
				// automatic filling never marks the name as typed.
				txtPage.KeyPress += delegate { _pageTyped = true; };
				txtPage.TextChanged += delegate { UpdateOK(); };

				AddRow("T&emplate:", cboTemplate, y += 30);
				cboTemplate.Name = "cboTemplate";
				cboTemplate.DropDownStyle = ComboBoxStyle.DropDownList;
				cboTemplate.Items.Add("(none)");
				cboTemplate.SelectedIndex = 0;
			}

			btnOK.Name = "btnOK";
			btnOK.Text = "OK";
			btnOK.DialogResult = DialogResult.OK;
			btnOK.SetBounds(216, y + 36, 75, 23);
			btnOK.Enabled = false;

			btnCancel.Name = "btnCancel";
			btnCancel.Text = "Cancel";
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.SetBounds(297, y + 36, 75, 23);

			Text = renameOnly ? "Rename" : "New Page";
			ClientSize = new Size(384, y + 71);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			// AddRow has already added the rows, so only the buttons remain.
			Controls.AddRange(new Control[] { btnOK, btnCancel });
		}

		private void AddRow(string label, Control field, int y)
		{
			Label l = new Label();
			l.Text = label;
			// The label sits 3 pixels below the field's top to line up with its text.
			l.SetBounds(12, y + 3, 80, 20);
			field.SetBounds(96, y, 276, 21);
			Controls.Add(l);
			Controls.Add(field);
		}

		private void UpdateOK()
		{
			// With renameOnly the page box is never shown, so only the title counts.
			btnOK.Enabled = txtTitle.Text.Trim().Length > 0 && (_renameOnly || txtPage.Text.Trim().Length > 0);
		}

		/// <summary>Template files (full paths) offered in the list.</summary>
		public string[] Templates
		{
			get { return _templates; }
			set
			{
				_templates = value ?? new string[0];
				cboTemplate.Items.Clear();
				cboTemplate.Items.Add("(none)");
				foreach (string t in _templates) cboTemplate.Items.Add(Path.GetFileName(t));
				// The first template is selected when there is one. A null value leaves "(none)"
				// alone in the list.
				cboTemplate.SelectedIndex = _templates.Length > 0 ? 1 : 0;
			}
		}

		public string BasePath { get; set; }

		public string EditTextPage
		{
			get { return txtPage.Text.Trim(); }
			set { txtPage.Text = value; _pageTyped = !string.IsNullOrEmpty(value); }
		}

		public string EditTextTitle
		{
			get { return txtTitle.Text.Trim(); }
			set { txtTitle.Text = value; }
		}

		/// <summary>The chosen template's full path, or "" for none.</summary>
		public string EditTextTemplate
		{
			get { return cboTemplate.SelectedIndex > 0 ? _templates[cboTemplate.SelectedIndex - 1] : string.Empty; }
			set
			{
				int i = Array.IndexOf(_templates, value);
				// A path not in _templates makes IndexOf return -1, which selects index 0,
				// "(none)".
				cboTemplate.SelectedIndex = i + 1;
			}
		}
	}
}
