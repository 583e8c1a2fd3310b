/*
 * Dialog that edits a copy of an index keyword's topic list and writes it back only when OK is
 * pressed. The constructor copies the item's topics into _topics and builds the controls. Add and
 * Remove change only that copy and set _topicsChanged, and FillTopics redraws the list box from
 * it. OK runs Apply, which creates the item when none was given, stores the trimmed keyword,
 * replaces the topics if they changed and sets Dirty and IndexItemDirty for the caller to read
 * afterwards.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// Edits an index keyword and its topics, or makes a new one when given null. The item is
	/// changed only on OK.
	/// </summary>
	public class KeywordForm : Form
	{
		private TextBox txtKeyword;
		private ListBox lstTopics;
		private Button btnAdd;
		private Button btnRemove;
		private Button btnOK;
		private Button btnCancel;
		private IndexItem _item;
		private string _basePath;
		/// <summary>
		/// Working copy of the topics. Its order matches the list box rows, so a selected row index
		/// addresses it directly.
		/// </summary>
		private List<IndexTopic> _topics;
		/// <summary>
		/// Set by any add or remove, even one a later step undoes, and then Apply rewrites the
		/// item's topics.
		/// </summary>
		private bool _topicsChanged;

		public KeywordForm(IndexItem indexItem, string basePath)
		{
			_item = indexItem;
			_basePath = basePath;
			// The new list holds the same topic objects, so adding or removing here leaves
			// indexItem.Topics untouched until Apply.
			_topics = indexItem == null ? new List<IndexTopic>() : new List<IndexTopic>(indexItem.Topics);

			txtKeyword = new TextBox();
			lstTopics = new ListBox();
			btnAdd = new Button();
			btnRemove = new Button();
			btnOK = new Button();
			btnCancel = new Button();

			Label l = new Label();
			l.Text = "&Keyword:";
			l.SetBounds(12, 15, 70, 20);
			txtKeyword.Name = "txtKeyword";
			txtKeyword.SetBounds(86, 12, 286, 21);
			txtKeyword.Text = indexItem == null ? string.Empty : indexItem.KeyWord;
			// A blank keyword keeps OK disabled, so Apply never stores an empty keyword.
			txtKeyword.TextChanged += delegate { btnOK.Enabled = txtKeyword.Text.Trim().Length > 0; };

			Label t = new Label();
			t.Text = "&Topics:";
			t.SetBounds(12, 42, 70, 20);
			lstTopics.Name = "lstTopics";
			lstTopics.BackColor = SystemColors.Window;
			lstTopics.SetBounds(12, 62, 279, 130);
			lstTopics.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

			btnAdd.Name = "btnAdd";
			btnAdd.Text = "&Add...";
			btnAdd.SetBounds(297, 62, 75, 23);
			btnAdd.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			btnAdd.Click += delegate { AddTopic(Utils.OpenExistingHtmlFile(_basePath)); };

			btnRemove.Name = "btnRemove";
			btnRemove.Text = "&Remove";
			btnRemove.SetBounds(297, 91, 75, 23);
			btnRemove.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			btnRemove.Click += delegate
			{
				if (lstTopics.SelectedIndex < 0) return;
				_topics.RemoveAt(lstTopics.SelectedIndex);
				_topicsChanged = true;
				FillTopics();
			};

			btnOK.Name = "btnOK";
			btnOK.Text = "OK";
			btnOK.SetBounds(216, 202, 75, 23);
			btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			btnOK.Enabled = txtKeyword.Text.Trim().Length > 0;
			// Apply runs before the result is set, so the item and the flags are already updated
			// when ShowDialog returns OK.
			btnOK.Click += delegate { Apply(); DialogResult = DialogResult.OK; Close(); };

			btnCancel.Name = "btnCancel";
			btnCancel.Text = "Cancel";
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.SetBounds(297, 202, 75, 23);
			btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

			Text = indexItem == null ? "New Keyword" : "Edit Keyword";
			ClientSize = new Size(384, 237);
			FormBorderStyle = FormBorderStyle.SizableToolWindow;
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			Controls.AddRange(new Control[] { l, txtKeyword, t, lstTopics, btnAdd, btnRemove, btnOK, btnCancel });
			FillTopics();
		}

		/// <summary>The edited item; after OK on a new keyword, the new item.</summary>
		public IndexItem IndexItem
		{
			get { return _item; }
		}

		/// <summary>True after OK when the keyword or its topics changed.</summary>
		public bool Dirty { get; private set; }

		/// <summary>True after OK when what the tree shows changed: a new or renamed keyword.</summary>
		public bool IndexItemDirty { get; private set; }

		/// <summary>Adds a page (full path or relative to the base path) as a topic, once.</summary>
		public void AddTopic(string htmlFile)
		{
			if (string.IsNullOrEmpty(htmlFile)) return;
			string fullPath = htmlFile;
			if (Path.IsPathRooted(htmlFile))
				htmlFile = Utils.GetRelativePath(htmlFile, _basePath);
			else if (!string.IsNullOrEmpty(_basePath))
				fullPath = Path.Combine(_basePath, htmlFile);
			// Duplicates are checked on the stored, possibly relativized path, ignoring case, so
			// adding the same page twice keeps one topic. The title is still read from the full
			// path.
			if (_topics.Exists(p => p.HtmlFile.Equals(htmlFile, StringComparison.CurrentCultureIgnoreCase))) return;
			_topics.Add(new IndexTopic(Utils.GetTitle(fullPath), htmlFile));
			_topicsChanged = true;
			FillTopics();
			// The new topic is last in _topics, so index Count - 1 highlights it.
			lstTopics.SelectedIndex = _topics.Count - 1;
		}

		private void FillTopics()
		{
			lstTopics.Items.Clear();
			foreach (IndexTopic topic in _topics)
				lstTopics.Items.Add(topic.Title + " (" + topic.HtmlFile + ")");
		}

		private void Apply()
		{
			string keyword = txtKeyword.Text.Trim();
			if (_item == null)
			{
				// The IndexItem constructor gives it a unique negative Id until a list numbers it.
				_item = new IndexItem();
				IndexItemDirty = true;
			}
			else if (_item.KeyWord != keyword)
			{
				IndexItemDirty = true;
			}
			_item.KeyWord = keyword;
			if (_topicsChanged)
			{
				_item.Topics.Clear();
				_item.Topics.AddRange(_topics);
			}
			// Renaming alone sets IndexItemDirty and so Dirty. Adding a topic without renaming
			// gives Dirty true and IndexItemDirty false.
			Dirty = IndexItemDirty || _topicsChanged;
		}
	}
}
