/*
 * Supplies the right-click menu and the edit, add and delete actions for one node of a
 * FlexibleTreeView, for either the table-of-contents tree or the keyword index tree. The
 * constructor reads the tree's name to pick the mode and takes the base path from the owning
 * control. ShowContextMenu builds the menu, and its handlers call EditNode, AddChildNode,
 * AddNewIndexNode, DeleteNode or the owning control's OpenHtmlFile. The add and delete actions
 * change the list bound as the tree's data source, refresh the binding, reselect a node and then
 * raise the owning control's notification; renaming a content node changes the bound item in
 * place.
 */
namespace HtmlHelpContentTree
{
	using System;
	using System.IO;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Collections;
	using DevComponents.DotNetBar;
	using ARMSoft.FlexibleTreeView;
	using ARMSoft.FlexibleTreeView.Data;
	using ARMSoft.FlexibleTreeView.Data.Nodes;
	using lorbetec;

	using ARMSoft.FlexibleTreeView.Nodes;


	internal class BoundNode
	{
        /// <summary>
        /// A new menu is built on every ShowContextMenu call and replaces the previous one.
        /// </summary>
        private ContextMenuStrip _contextMenu;
        private object _parent;
		private Node _node;
		/// <summary>
		/// The data item behind the node: a TOCItem in content mode and an IndexItem in index mode,
		/// which the casts throughout rely on.
		/// </summary>
		private object _BoundObject;
		private FlexibleTreeView _treeview;
		/// <summary>
		/// Cached data source of the tree, used by AddChildNode and NewId; the index methods read
		/// the data source again instead.
		/// </summary>
		private IList _list;
		
		/// <summary>
		/// If the tree name matches neither case in the constructor, the mode stays ContentNode and
		/// the base path stays empty.
		/// </summary>
		private BoundNodeType _BoundNodeType = BoundNodeType.ContentNode;
		private string _basePath = "";
		
		enum BoundNodeType
		{
			ContentNode,
			IndexNode
		}
		
		public BoundNode(object parent, Node node)
		{
			_parent = parent;
			_node = node;
			_BoundObject = ((BindableNode) node).BoundObject;
			_treeview = node.Treeview;
			_list = (IList) _treeview.DataBinding.DataSource;
			
			// The tree name decides the mode, so parent must be the matching control type or the
			// cast throws InvalidCastException.
			switch (_treeview.Name)
			{
				case "ftvContentTree":
					_BoundNodeType = BoundNodeType.ContentNode;
					_basePath = ((HtmlHelpContentTreeControl) parent).BasePath;
					break;
				case "ftvIndexTree":
					_BoundNodeType = BoundNodeType.IndexNode;
					_basePath = ((HtmlHelpIndexTreeControl) parent).BasePath;
					break;
			}
		}
		
		internal void ShowContextMenu(Point location)
		{
			_contextMenu = new ContextMenuStrip();

			// Undo and Redo are added but hidden, so they never appear in the menu.
			ToolStripMenuItem item = new ToolStripMenuItem("&Undo");
			item.ShortcutKeys = Keys.Z | Keys.Control;
			item.ShortcutKeyDisplayString = "Ctrl+Z";
			item.ShowShortcutKeys = true;
			item.Visible = false;
			item.Click += new EventHandler(undo_Click);

			_contextMenu.Items.Add(item);

			item = new ToolStripMenuItem("&Redo");
			item.Visible = false;
			item.Click += new EventHandler(redo_Click);

			_contextMenu.Items.Add(item);

			item = new ToolStripMenuItem("&Open Page");
			item.Click += new EventHandler(open_Click);
			_contextMenu.Items.Add(item);
		
			if (_BoundNodeType == BoundNodeType.ContentNode)
			{
				string path = ((TOCItem) _BoundObject).HtmlFile;
				if (path.ToLower().StartsWith("http"))
					item.Visible = false;
				else
					_contextMenu.Items.Add(new ToolStripSeparator());
			}
			else
				_contextMenu.Items.Add(new ToolStripSeparator());
			
			if (_BoundNodeType == BoundNodeType.ContentNode)
			{
				item = new ToolStripMenuItem("&New...");
				item.Click += new EventHandler(New_Click);
				_contextMenu.Items.Add(item);
			}
			
			item = new ToolStripMenuItem("&Add...");
			item.Click += new EventHandler(Add_Click);
			_contextMenu.Items.Add(item);

			if (_BoundNodeType == BoundNodeType.ContentNode)
			{
				_contextMenu.Items.Add(new ToolStripSeparator());
				
				item = new ToolStripMenuItem("&Rename...");
				item.Click += new EventHandler(edit_Click);
				_contextMenu.Items.Add(item);
			}
			else if (_BoundNodeType == BoundNodeType.IndexNode)
			{
				item = new ToolStripMenuItem("&Edit");
				item.Click += new EventHandler(edit_Click);
				_contextMenu.Items.Add(item);
			}
			
			if (_BoundNodeType == BoundNodeType.ContentNode || _BoundNodeType == BoundNodeType.IndexNode)
			{
				item = new ToolStripMenuItem("&Delete");
				item.Click += new EventHandler(delete_Click);
				_contextMenu.Items.Add(item);
			}
			
			if (_BoundNodeType == BoundNodeType.IndexNode)
			{
				_contextMenu.Items.Add(new ToolStripSeparator());
				
				item = new ToolStripMenuItem("&Sort Alphabetically");
				item.Click += new EventHandler(sort_Click);
				_contextMenu.Items.Add(item);
			}
			
			// The ContextMenuStrip.Show overload used here takes location in screen coordinates.
			_contextMenu.Show(location, ToolStripDropDownDirection.BelowRight);
		}
		
		/// <summary>
		/// Turns sorting of the first index column off and back on, then sets ascending order
		/// before notifying listeners through InvokeTreeChanged.
		/// </summary>
		void sort_Click(object sender, EventArgs e)
		{
			((HtmlHelpIndexTreeControl) _parent).IndexTree.Columns[0].Sortable = false;
			((HtmlHelpIndexTreeControl) _parent).IndexTree.Columns[0].Sortable = true;
			((HtmlHelpIndexTreeControl) _parent).IndexTree.Columns[0].SortOrder = System.Windows.Forms.SortOrder.Ascending;
			
			((HtmlHelpIndexTreeControl) _parent).InvokeTreeChanged();
		}
		
		void undo_Click(object sender, EventArgs e)
		{
			MessageBox.Show("Undo");
		}

		void redo_Click(object sender, EventArgs e)
		{
			MessageBox.Show("Redo");
		}

		/// <summary>
		/// The mode decides which owning control type opens the page.
		/// </summary>
		void open_Click(object sender, EventArgs e)
		{
			if (_BoundNodeType == BoundNodeType.ContentNode)
				((HtmlHelpContentTreeControl) _parent).OpenHtmlFile();
			else if (_BoundNodeType == BoundNodeType.IndexNode)
				((HtmlHelpIndexTreeControl) _parent).OpenHtmlFile();
		}
		
		void edit_Click(object sender, EventArgs e)
		{
			EditNode();
		}
		
		void New_Click(object sender, EventArgs e)
		{
			AddChildNode(true);
		}

		/// <summary>
		/// In content mode Add attaches an existing HTML file as a child; in index mode it inserts
		/// a new keyword.
		/// </summary>
		void Add_Click(object sender, EventArgs e)
		{
			if (_BoundNodeType == BoundNodeType.ContentNode)
			{
				AddChildNode(false); 
			}
			else if (_BoundNodeType == BoundNodeType.IndexNode)
				AddNewIndexNode();
		}
		
		void delete_Click(object sender, EventArgs e)
		{
			DeleteNode();
		}
		
		/// <summary>
		/// Finds the list position of the item whose Id equals the node's Id and inserts the new
		/// keyword before it; with Ids [4, 7, 9] and node Id 7 it goes to position 1. With no
		/// match, i stays 0 and the item goes first. A cancelled dialog changes nothing.
		/// </summary>
		public void AddNewIndexNode()
		{
			if (_BoundNodeType == BoundNodeType.IndexNode)
			{
				int nodeId = (int) ((BindableNode) _node).Id;
				
				IList list = (IList) _treeview.DataBinding.DataSource;
				IndexItem item = null;
				
				int i = 0;
				for (int j = 0; j < list.Count; j++)
				{
					if (((IndexItem) list[j]).Id == nodeId)
					{
						i = j;
						break;
					}
				}
				// Passing null asks KeywordForm for a new item, which is then read from its
				// IndexItem property.
				KeywordForm keywordform = new KeywordForm(null, _basePath);
				if (keywordform.ShowDialog() == DialogResult.OK)
				{
					item = keywordform.IndexItem;
					
					list.Insert(i, item);
					((HtmlHelpIndexTreeControl) _treeview.Parent).BindingRefresh();
					((HtmlHelpIndexTreeControl) _treeview.Parent).InvokeNodeInserted();
				}
			}
		}

		/// <summary>
		/// Content nodes are renamed through NewPageForm in edit mode. Index nodes are edited
		/// through KeywordForm, where IndexItemDirty triggers a rebind and Dirty triggers the
		/// edited notification, each checked separately.
		/// </summary>
		public void EditNode()
		{
			if (_BoundNodeType == BoundNodeType.ContentNode)
			{
				NewPageForm newPageForm = new NewPageForm(true);
				newPageForm.EditTextTitle = ((TOCItem) _BoundObject).Name;

				if (newPageForm.ShowDialog() == DialogResult.OK)
				{
					// CompareTo is a culture-sensitive comparison; an unchanged title causes no
					// update and no event.
					if (((TOCItem) _BoundObject).Name.CompareTo(newPageForm.EditTextTitle) != 0)
					{
						_treeview.BeginUpdate();
						((TOCItem) _BoundObject).Name = newPageForm.EditTextTitle;
						_treeview.EndUpdate();
						((HtmlHelpContentTreeControl) _treeview.Parent).InvokeNodeEdited();
					}
				}
			}
			else if (_BoundNodeType == BoundNodeType.IndexNode)
			{
				int nodeId = (int) ((BindableNode) _node).Id;
				IndexItem item = (IndexItem) ((BindableNode) _node).BoundObject;
				// With no bound item, no dialog is shown.
				if (item == null)
					return;
				KeywordForm keywordform = new KeywordForm(item, _basePath);
				
				if (keywordform.ShowDialog() == DialogResult.OK)
				{
					if (keywordform.IndexItemDirty)
					{
						((HtmlHelpIndexTreeControl) _treeview.Parent).BindingRefresh();
					}
					
					if (keywordform.Dirty)
					{
						((HtmlHelpIndexTreeControl) _treeview.Parent).InvokeNodeEdited();
					}
				}
			}
		}
		
		public void AddChildNode(bool NewPage)
		{
			if (_BoundNodeType == BoundNodeType.ContentNode)
			{
				// Records the path from the node up to the top level: indexes[0] is the node's own
				// index and the last entry belongs to its top-level ancestor. A node at
				// Nodes[2].Nodes[0] gives [0, 2].
				System.Collections.Generic.List<int> indexes = new System.Collections.Generic.List<int>();
				
				indexes.Add(_node.Index);
				
				Node parentNode = _node.Parent;
				if (_node.Parent != null)
				{
					do
					{
						indexes.Add(parentNode.Index);
						parentNode = parentNode.Parent;
					}
					while (parentNode != null);
				}
			
				TOCItem item = new TOCItem();
				if (NewPage)
				{
					NewPageForm newPageForm = new NewPageForm();
					newPageForm.Text = "New TOC Item";
					// The "*.htm?" pattern picks .htm and .html pages from a templates folder
					// under the base path.
					string templateDir = Path.Combine(_basePath, "templates");
					
					if (Directory.Exists(templateDir))
					{
						string[] templates = Directory.GetFiles(templateDir, "*.htm?", SearchOption.TopDirectoryOnly);
						newPageForm.Templates = templates;
					}
					newPageForm.BasePath = _basePath;

					if (newPageForm.ShowDialog() != DialogResult.OK)
						return;
					
					string input = newPageForm.EditTextPage;
					// Input without an extension gets ".htm", so "intro" becomes "intro.htm".
					if (Path.GetExtension(input) == string.Empty)
					{
						input += ".htm";
					}
					string htmlFile = Utils.ValidFileName(input);
					// An empty result from ValidFileName aborts the add.
					if (htmlFile.Length == 0)
						return;

					// Rooted paths are made relative to the base path so that Local stays
					// relative.
					if (Path.IsPathRooted(htmlFile))
						htmlFile = Utils.GetRelativePath(htmlFile, _basePath);
						
					string fullPath = Path.Combine(_basePath, htmlFile);
					
					// Reprompts for as long as the chosen file already exists; cancelling the
					// dialog returns without adding anything.
					while (File.Exists(fullPath))
					{
						Utils.ShowMessage("File " + fullPath + " already exists!", eTaskDialogIcon.Delicious, "Help Editor", "", eTaskDialogButton.Ok);
					
						if (newPageForm.ShowDialog() != DialogResult.OK)
							return;

						input = newPageForm.EditTextPage;
						if (Path.GetExtension(input) == string.Empty)
						{
							input += ".htm";
						}
						htmlFile = Utils.ValidFileName(input);
						if (htmlFile.Length == 0)
							return;
						
						if (Path.IsPathRooted(htmlFile))
							htmlFile = Utils.GetRelativePath(htmlFile, _basePath);
						
						fullPath = Path.Combine(_basePath, htmlFile);
					}
					
					item.Local = htmlFile;
					item.Name = newPageForm.EditTextTitle;
					item.Template = newPageForm.EditTextTemplate;
				}
				else
				{
					string htmlFile = Utils.OpenExistingHtmlFile(_basePath);
					if (htmlFile.Length == 0)
						return;
					
					string name = Utils.ValidFileName(htmlFile);
					if (name.Length == 0)
						return;
						
					// If ValidFileName changed the chosen name, the file is renamed on disk before
					// it is used.
					if (!name.Equals(htmlFile))
					{
						File.Move(htmlFile, name);
						htmlFile = name;
					}
					
					item.Name = Utils.GetHtmlFileTitle(new FileInfo(htmlFile));
					item.Local = Utils.GetRelativePath(htmlFile, _basePath);
				}
				
				// The new item is linked to the clicked node's item both by Id and by reference.
				item.ParentId = ((TOCItem) _BoundObject).Id;
				item.Parent = (TOCItem) _BoundObject;
				
				item.Id = NewId();
				
				// After the refresh the tree's nodes are found again through the recorded indexes
				// rather than through the old node references.
				_list.Add(item);
				_treeview.DataBinding.Refresh();
				
				// Walks the recorded path from the top-level index down to the node itself,
				// expanding each level; for [0, 2] it expands Nodes[2] and then Nodes[2].Nodes[0].
				int i = indexes.Count - 1;
				parentNode = _treeview.Nodes[indexes[i]];
				parentNode.Expanded = true;
				if (i > 0)
				{
					do
					{
						i--;
						parentNode = parentNode.Nodes[indexes[i]];
						parentNode.Expanded = true;
					}
					while (i > 0);
				}
				
				// Selects the last child of the expanded node, or the node itself when it has no
				// children, and then scrolls the selection into view.
				if (parentNode.Nodes.Count > 0)
					parentNode.Nodes[parentNode.Nodes.Count - 1].Select();
				else
					parentNode.Select();
					
				_treeview.SelectedNode.EnsureVisible();
				
				((HtmlHelpContentTreeControl) _treeview.Parent).InvokeNodeInserted();
				
				// For a new page, the owning control opens the file only after the insert
				// notification.
				if (NewPage)
					((HtmlHelpContentTreeControl) _parent).OpenNewHtmlFile();
			}
		}
		
		public void DeleteNode()
		{
			System.Collections.Generic.List<int> indexes = new System.Collections.Generic.List<int>();
			Node parentNode = null;
			int i = 0;
			
			if (_BoundNodeType == BoundNodeType.ContentNode)
			{
				// Only an explicit No cancels; any other dialog result goes on to delete.
				eTaskDialogResult d = Utils.ShowMessage("Do you want to delete \"" + ((TOCItem) _BoundObject).Name + "\"?\n\rIf you click Yes, you won't be able to undo the deletion.", eTaskDialogIcon.Delicious, "Help Editor", "Delete Content Tree Item", eTaskDialogButton.Yes | eTaskDialogButton.No);
				if (d == eTaskDialogResult.No)
					return;

				// remove from parent collection
				if (_node.Parent != null)
					_node.Parent.Select();
				// The parent is selected before the node is detached, and _node is then cleared.
				_node.Detach(false);
				_node = null;
				
				
				((HtmlHelpContentTreeControl) _treeview.Parent).BindingRefresh();
			}
			else if (_BoundNodeType == BoundNodeType.IndexNode)
			{
				eTaskDialogResult d = Utils.ShowMessage("Do you want to delete \"" + ((IndexItem) _BoundObject).KeyWord + "\"?\n\rIf you click Yes, you won't be able to undo the deletion.", eTaskDialogIcon.Delicious, "Help Editor", "Delete Index Item", eTaskDialogButton.Yes | eTaskDialogButton.No);
				if (d == eTaskDialogResult.No)
					return;

				int nodeId = (int) ((BindableNode) _node).Id;
				
				IList list = (IList) _treeview.DataBinding.DataSource;
				
				// Remembers the node's position among its siblings and the index path from its
				// parent, or from the root when it has no parent, upward.
				int selectedIndex = _node.Index;

				parentNode = _node.Parent;
				if (parentNode == null)
					parentNode = _treeview.Root;
					
				do
				{
					indexes.Add(parentNode.Index);
					parentNode = parentNode.Parent;
				}
				while (parentNode != null);
				
				IndexItem item = null;

				// Looks up the list item by Id rather than by reference.
				for (int j = 0; j < list.Count; j++)
				{
					if (((IndexItem) list[j]).Id == nodeId)
					{
						item = (IndexItem) list[j];
						break;
					}
				}
				list.Remove(item);
				((HtmlHelpIndexTreeControl) _treeview.Parent).BindingRefresh();
				
				// The walk back down from the root runs only when more than one index was
				// recorded.
				i = indexes.Count;
				parentNode = _treeview.Root;
				
				if (i > 1)
				{
					do
					{
						i--;
						parentNode = parentNode.Nodes[indexes[i]];
						parentNode.Expanded = true;
					}
					while (i > 0);
				}
				
				// The empty catch discards errors from indexes that no longer fit the rebuilt
				// tree, so selection is best effort and InvokeNodeRemoved still runs.
				try
				{
					if (parentNode != _treeview.Root)
						parentNode.Select();
					
					// Selects the previous sibling only when the deleted index was greater than 1;
					// deleting index 3 selects index 2.
					if (selectedIndex > 1)
					{
						parentNode.Nodes[selectedIndex - 1].Select();
						_treeview.SelectedNode.EnsureVisible();
					}
				}
				catch {}

				
				((HtmlHelpIndexTreeControl) _treeview.Parent).InvokeNodeRemoved();
			}
			
		}
		
		/// <summary>
		/// Compares by reference and returns -1 when the value is not in the data source.
		/// </summary>
		private int IndexOf(object value)
		{
			IList list = (IList) _node.Treeview.DataBinding.DataSource;
			int result = -1;
			for (int i = 0; i < list.Count; i++)
			{
				if (list[i] == value)
				{
					result = i;
					break;
				}
			}
			return result;
		}
		
		/// <summary>
		/// Returns one more than the largest Id, or 0 for an empty list; Ids 3, 8 and 5 give 9. The
		/// foreach casts every element to TOCItem, so the list must hold only TOCItems.
		/// </summary>
		int NewId()
		{
			int result = 0;
			foreach (TOCItem trip in _list)
			{
				if (trip.Id >= result)
					result = trip.Id + 1;
			}
			return result;
		}
	}
}
