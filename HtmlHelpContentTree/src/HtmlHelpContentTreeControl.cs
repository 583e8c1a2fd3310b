/*
 * Shows an HTML Help table of contents (.hhc) in a FlexibleTreeView that is bound to a flat
 * List<TOCItem>, where each item's Id and ParentId define the hierarchy. LoadHHC parses the file
 * into that list and binds it. Edits mutate either the list or the tree nodes, then refresh the
 * binding and raise the control's events for the host. Edits come from the context menus, from
 * drags out of a tree named "ftvProjectFolder" or within this tree, from F2 rename and from
 * removal. BindingRefresh rebuilds the list from the current node layout, renumbering Ids.
 * WriteHHC raises BeforeSaved and passes the tree and the stored properties to HHCWriter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Drawing;

using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Column;
using ARMSoft.FlexibleTreeView.Data.Nodes;
using ARMSoft.FlexibleTreeView.NodeControls;
using ARMSoft.FlexibleTreeView.Nodes;

using lorbetec;

namespace HtmlHelpContentTree
{
	public class HtmlHelpContentTreeControl : UserControl
	{
		/// <summary>
		/// Replaced with a new menu each time ShowContextMenu runs.
		/// </summary>
		private ContextMenuStrip _contextMenu;
		private string _hhcFile = string.Empty;
		/// <summary>
		/// Taken from HHCParser.Properties when a file is parsed and handed back unchanged to
		/// HHCWriter on save.
		/// </summary>
		private string _properties = "";
		/// <summary>
		/// After parsing this is the same list object as the data source. BindingRefresh replaces
		/// it with a new renumbered list, which TreeRefresh then copies into the data source.
		/// </summary>
		private List<TOCItem> _toc = null;
		/// <summary>
		/// Starts null and is only appended to by EnumChildNodes, so a list must be assigned before
		/// that method runs.
		/// </summary>
		private List<Node> _nodes = null;

		[Description("Occurs before saving.")]
		public event EventHandler BeforeSaved;
		[Description("Occurs after doubleclick on node.")]
		public event EventHandler OpenHtmlPage;
		[Description("Occurs after doubleclick on node.")]
		public event EventHandler OpenNewHtmlPage;
		[Description("Occurs when a node under the mouse cursor has changed.")]
		public event EventHandler HotNodeChanged;
		[Description("Occurs after the treeview focused node has changed.")]
		public event EventHandler FocusedNodeChanged;
		[Description("Occurs after the node has edited.")]
		public event EventHandler NodeEdited;
		[Description("Occurs after the node has removed.")]
		public event EventHandler NodeRemoved;
		[Description("Occurs after the node has inserted.")]
		public event EventHandler NodeInserted;
		[Description("Occurs after the tree has changed.")]
		public event EventHandler TreeChanged;

		private System.ComponentModel.IContainer components = null;
		public FlexibleTreeView ftvContentTree;
		/// <summary>
		/// The bound data source cast back to its list type; null before any file is loaded and
		/// after Clear.
		/// </summary>
		public List<TOCItem> TOCItems
		{
			get
			{
				return (System.Collections.Generic.List<TOCItem>)ftvContentTree.DataBinding.DataSource;
			}
		}
		
		public string HHCFile
		{
			get
			{
				return _hhcFile;
			}
		}
		
		/// <summary>
		/// Directory of the loaded .hhc; every relative Local path and the templates folder are
		/// resolved against it.
		/// </summary>
		public string BasePath
		{
			get { return System.IO.Path.GetDirectoryName(_hhcFile); }
		}
		
		/// <summary>
		/// Built anew on every read by scanning the bound items, so it reflects the current tree.
		/// </summary>
		public List<string> HtmlFiles
		{
			get
			{
				return GetHtmlFiles();
			}
		}
		
		public HtmlHelpContentTreeControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// With these field names the binding builds the hierarchy from the flat list: an item
			// whose ParentId equals another item's Id becomes its child, and items with a null
			// ParentId become root nodes.
			ftvContentTree.DataBinding.KeyFieldName = "Id";
			ftvContentTree.DataBinding.ParentFieldName = "ParentId";
		}
		
		/// <summary>
		/// Only unbinds and forgets the path; _toc and _properties keep their last values.
		/// </summary>
		public void Clear()
		{
			ftvContentTree.DataBinding.DataSource = null;
			ftvContentTree.DataBinding.Refresh();
			_hhcFile = string.Empty;
		}
		
		/// <summary>
		/// Depth-first, pre-order walk that appends each child right after its parent and sets its
		/// Id to the list position before adding. Example: root A gets Id 0, its children B and C
		/// get 1 and then 2, but B's own children are numbered before C, and the next root follows
		/// the whole subtree.
		/// </summary>
		private void AddChildTOCItems(ref TOCItem tocItem, Node node, ref List<TOCItem> toc )
		{
			if (node.Nodes == null) return;
			foreach(Node child in node.Nodes)
			{
				TOCItem item = (TOCItem)((BindableNode)child).BoundObject;
				item.Id = toc.Count;
				item.ParentId = tocItem.Id;
				item.Parent = tocItem;
				toc.Add(item);

				AddChildTOCItems(ref item, child, ref toc);
			}
		}
		
		/// <summary>
		/// Rebuilds the flat list in visual tree order after nodes have been moved or detached, so
		/// Ids become 0..n-1 and every ParentId and Parent matches the tree again. The selected
		/// item is captured as an object before TreeRefresh rebuilds the nodes, then found again by
		/// reference, expanded and scrolled into view.
		/// </summary>
		public void BindingRefresh()
		{
			List<TOCItem> toc = new List<TOCItem>();
			// With no root node collection this returns early; _toc is unchanged and TreeChanged
			// is not raised.
			if (ftvContentTree.Root.Nodes == null) return;
			foreach(Node node in ftvContentTree.Root.Nodes)
			{
				TOCItem item = (TOCItem)((BindableNode)node).BoundObject;
				item.Id = toc.Count;
				item.ParentId = null;
				item.Parent = null;
				toc.Add(item);
				AddChildTOCItems(ref item, node, ref toc);
			}
			_toc = toc;

			Node containerNode = ftvContentTree.SelectedNode;
			TOCItem itemPrev = null;
			if (containerNode != null)
			{
				itemPrev = (TOCItem)((BindableNode)containerNode).BoundObject;
			}
			TreeRefresh();

			if (itemPrev != null)
			{
				SelectItem(itemPrev);
				if (ftvContentTree.SelectedNode != null)
				{
					ftvContentTree.SelectedNode.Expanded = true;
					ftvContentTree.SelectedNode.EnsureVisible();
				}
			}
			
			InvokeTreeChanged();
		}
		
		/// <summary>
		/// _toc is copied first because it can be the very list used as the data source, as it is
		/// after ParseHhcFile; clearing the data source would then also empty the list being
		/// copied.
		/// </summary>
		public void TreeRefresh()
		{
			List<TOCItem> items = new List<TOCItem>(_toc);
			((System.Collections.Generic.List<TOCItem>)ftvContentTree.DataBinding.DataSource).Clear();
			foreach(TOCItem item in items)
			{
				((System.Collections.Generic.List<TOCItem>)ftvContentTree.DataBinding.DataSource).Add(item);
			}
		}
		
		/// <summary>
		/// The path is stored before parsing so BasePath already holds a value while the file
		/// loads.
		/// </summary>
		public void LoadHHC(string FileName)
		{
			_hhcFile = FileName;
			ParseHhcFile(FileName);
		}
		
		public void WriteHHC(string FileName)
		{
			// An empty name or a missing target directory makes this return silently, without
			// raising BeforeSaved.
			if (string.IsNullOrEmpty(FileName)) return;
			if (!Directory.Exists(Path.GetDirectoryName(FileName))) return;
			if (BeforeSaved != null)
			{
				BeforeSaved(ftvContentTree, new System.EventArgs());
			}
			HHCWriter.WriteHHC(FileName, ftvContentTree, _properties);			
		}

		/// <summary>
		/// BeginUpdate/EndUpdate bracket the whole rebind so the tree repaints once. The parsed
		/// list becomes both _toc and the data source.
		/// </summary>
		private void ParseHhcFile(string FileName)
		{
			ftvContentTree.BeginUpdate();						
			ftvContentTree.Clear();

			_toc = HHCParser.ParseHHC(FileName);
			_properties = HHCParser.Properties;
			ftvContentTree.DataBinding.DataSource = _toc;

			ftvContentTree.DataBinding.Refresh();
			ftvContentTree.DataBinding.BidirectionalMode = true; //tree modifications will push back to dataSource

			ftvContentTree.DataBinding.ReadOnly = true;
			// Expand the first node

			if (ftvContentTree.Nodes.Count > 0)
			{
				// Only the first root node is opened after loading; everything else stays
				// collapsed.
				ftvContentTree.Nodes[0].Expanded = true;
			}
			
			ftvContentTree.DragDropOptions.AllowDrag = true;
			ftvContentTree.DragDropOptions.AllowDrop = true;
			
			ftvContentTree.EndUpdate();
		}
		
		private void FlexibleTreeView_MouseDown(FlexibleTreeView pTreeview, MouseActionArgs pArgs)
		{
			// No context menu appears unless a loaded .hhc still exists on disk.
			if (_hhcFile == null || _hhcFile.Length == 0 ||
				!File.Exists(_hhcFile)) return;
			
			Point mousePoint = ftvContentTree.PointToScreen(pArgs.Location);
			
			// The node menu comes from BoundNode and is shown only when IsBeforeAction is false
			// and a node is under the cursor. The Add/New menu of this control is offered only
			// while the tree is empty.
			if (pArgs.Button == MouseButtons.Right && !pArgs.IsBeforeAction
				&& pArgs.Node != null)
			{
				BoundNode boundNode = new BoundNode(this, pArgs.Node);
				boundNode.ShowContextMenu(mousePoint);
			}
			else if (pArgs.Button == MouseButtons.Right
			         && ftvContentTree.Nodes.Count == 0)
			{
				ShowContextMenu(mousePoint);
			}
			
			ftvContentTree.BeginUpdate();						
			ftvContentTree.EndUpdate();
		}
		
		private void ShowContextMenu(Point location)
		{
			_contextMenu = new System.Windows.Forms.ContextMenuStrip();
			ToolStripMenuItem item;
			
			item = new ToolStripMenuItem("&Add...");
			item.Click += new EventHandler(Add_Click);
			_contextMenu.Items.Add(item);
			
			item = new ToolStripMenuItem("&New...");
			item.Click += new EventHandler(New_Click);
			_contextMenu.Items.Add(item);
			
			_contextMenu.Show(location, ToolStripDropDownDirection.BelowRight);
		}
		
		private void Add_Click(object sender, EventArgs e)
		{
			AddNewNode(false);
		}
		
		private void New_Click(object sender, EventArgs e)
		{
			AddNewNode(true);
		}

		/// <summary>
		/// newPage true asks NewPageForm for a new file name, title and template; false lets the
		/// user pick an existing HTML file. Either way the item is appended to the data source as a
		/// root (ParentId null) with the next free Id.
		/// </summary>
		private void AddNewNode(bool newPage)
		{
			TOCItem tocItem = new TOCItem();
			
			if (newPage)
			{
				NewPageForm p = new NewPageForm();
				p.Text = "New TOC Item";
				
				// Templates are read from a "templates" subfolder of BasePath; the "*.htm?"
				// pattern picks up both .htm and .html files.
				string templateDir = System.IO.Path.Combine(BasePath, "templates");
				if (System.IO.Directory.Exists(templateDir))
				{
					string[] files = System.IO.Directory.GetFiles(templateDir, "*.htm?", System.IO.SearchOption.TopDirectoryOnly);
					p.Templates = files;
				}
				
				p.BasePath = this.BasePath;
				if (p.ShowDialog() != DialogResult.OK) return;
				string path = p.EditTextPage;
				// A name without an extension gets ".htm", so "intro" becomes "intro.htm".
				if (System.IO.Path.GetExtension(path) == string.Empty)
				{
					path += ".htm";
				}
				
				// An empty result from ValidFileName cancels the whole add.
				string file = Utils.ValidFileName(path);
				if (file.Length == 0) return;
				// Rooted paths are made relative to BasePath, so Local is stored relative.
				if (System.IO.Path.IsPathRooted(file))
					file = Utils.GetRelativePath(file, BasePath);
				
				string fullPath = Path.Combine(BasePath, file);
				// The dialog reopens, with the same normalisation, until the name points to a file
				// that does not yet exist or the user cancels.
				while (File.Exists(fullPath))
				{
					Utils.ShowMessage("File " + fullPath + " already exists!",
					                  DevComponents.DotNetBar.eTaskDialogIcon.Delete,
					                  "Help Editor",
					                  string.Empty,
					                  DevComponents.DotNetBar.eTaskDialogButton.Ok);
					
					if (p.ShowDialog() != DialogResult.OK) return;
					path = p.EditTextPage;
					if (System.IO.Path.GetExtension(path) == string.Empty)
					{
						path += ".htm";
					}
					file = Utils.ValidFileName(path);
					if (file.Length == 0) return;
					if (System.IO.Path.IsPathRooted(file))
						file = Utils.GetRelativePath(file, BasePath);
					fullPath = Path.Combine(BasePath, file);
				}
				
				// No page file is written in this method; the host receives the new item through
				// OpenNewHtmlPage.
				tocItem.Local = file;
				tocItem.Name = p.EditTextTitle;
				tocItem.Template = p.EditTextTemplate;
			}
			else
			{
				// An empty string means the pick was cancelled.
				string htmlFile = Utils.OpenExistingHtmlFile(BasePath);
				if (htmlFile.Length == 0) return;
				string fixedFileName = Utils.ValidFileName(htmlFile);
				if (fixedFileName.Length == 0) return;
				// When ValidFileName changes the chosen name, the file is renamed on disk so that
				// Local matches the real file.
				if (!fixedFileName.Equals(htmlFile))
				{
					System.IO.File.Move(htmlFile, fixedFileName);
					htmlFile = fixedFileName;
				}
				tocItem.Name = Utils.GetHtmlFileTitle(new FileInfo(htmlFile));
				tocItem.Local = Utils.GetRelativePath(htmlFile, BasePath);
			}

			tocItem.Id = NewId();
			tocItem.ParentId = null;
			((System.Collections.IList)ftvContentTree.DataBinding.DataSource).Add(tocItem);
			ftvContentTree.DataBinding.Refresh();
			
			// The first root node is selected; NodeInserted is raised, then OpenNewHtmlFile raises
			// OpenNewHtmlPage for whichever node is selected.
			if (ftvContentTree.Nodes.Count > 0)
			{				
				ftvContentTree.Nodes[0].Select();
				ftvContentTree.SelectedNode.EnsureVisible();
				InvokeNodeInserted();
				OpenNewHtmlFile();
			}
		}
		
		/// <summary>
		/// On each data source change a NodeImage control is inserted first and attached to column
		/// 0, using the book open/closed state images set in InitializeComponent.
		/// </summary>
		private void FlexibleTreeView_DataSourceChanged(FlexibleTreeView pTreeview)
		{
			if (ftvContentTree.Columns.Count == 0) return;
			NodeImage myImageControl = new NodeImage();
			ftvContentTree.NodeControls.Insert(0, myImageControl);
			myImageControl.AttachToColumn(ftvContentTree.Columns[0]);
			myImageControl.UseStateImages = true;
		}

		/// <summary>
		/// Only DragDropContent payloads keep an effect. From the project folder tree a single node
		/// is accepted only when its text ends in .htm or .html.
		/// </summary>
		private void ftvContentTree_DragOver(object sender, DragEventArgs e)
		{
			FlexibleTreeView tv = (FlexibleTreeView)sender;
			DragDropContent dragDropContent = e.Data.GetData(typeof(DragDropContent)) as DragDropContent;
			
			if (dragDropContent != null)
			{
				if (dragDropContent.Treeview.Name == "ftvProjectFolder")
				{					
					// Block non-html files being dragged in
					
					if (dragDropContent.Nodes.Count != 1) return;
					Node draggednode = dragDropContent.Nodes[0];
					string name = draggednode.Text;
					if (!IsHtmlFile(Path.GetExtension(name)))
					{
						e.Effect = DragDropEffects.None;
					}
				}
			}
			else
			{
				e.Effect = DragDropEffects.None;
			}
		}
		
		/// <summary>
		/// For a project folder drop, the relative path is built by prefixing each ancestor's text
		/// up to, but not including, the level-0 node. Example: "a.htm" under "topics" under the
		/// level-0 node becomes "topics\a.htm", which is passed to DropHtmlFile.
		/// </summary>
		private void FlexibleTreeView_DragDrop(object sender, DragEventArgs e)
		{
			FlexibleTreeView tv = (FlexibleTreeView)sender;
			DragDropContent dragDropContent = e.Data.GetData(typeof(DragDropContent)) as DragDropContent;
			
			if (dragDropContent != null)
			{
				if (dragDropContent.Treeview.Name == "ftvProjectFolder")
				{
					// Allow html files to be dragged in
					
					if (dragDropContent.Nodes.Count != 1) return;
					Node draggednode = dragDropContent.Nodes[0];
					string name = draggednode.Text;
					Node checknode = draggednode.Parent;
					do
					{
						if (checknode.Level == 0)
						{
							// at the root of the col, so exit
							break;
						}
						name = Path.Combine(checknode.Text, name);
						if (checknode.Parent == null)
						{
							break;
						}
						checknode = checknode.Parent;
					}
					while (checknode.Level > 0);
					
					DropHtmlFile(name);
				}
				else if (dragDropContent.Treeview.Name == "ftvContentTree")
				{
					// rebuild selected path after drop
					
					if (dragDropContent.Nodes.Count != 1) {
						return;
					}
					// For a move within this tree, Ids and ParentIds are rebuilt from the
					// resulting node layout.
					BindingRefresh();
				}
			}
		}

		/// <summary>
		/// The sender is the selected TOCItem, not the tree; any exception during the cast or the
		/// handlers is swallowed.
		/// </summary>
		private void FlexibleTreeView_FocusedNodeChanged(FlexibleTreeView pTreeview)
		{
			try
			{
                if (pTreeview.SelectedNode != null)
                {
                    if (FocusedNodeChanged != null)
                    {
                        TOCItem item = (TOCItem)((BindableNode)pTreeview.SelectedNode).BoundObject;
                        FocusedNodeChanged(item, new System.EventArgs());
                    }
                }
			}
			catch
			{}
		}
		
		/// <summary>
		/// The sender is the TOCItem under the cursor; leaving all nodes (NewHotNode null) raises
		/// nothing.
		/// </summary>
		private void FlexibleTreeView_HotNodeChanged(FlexibleTreeView pTreeview, HotNodeChangedEventArgs pArgs)
		{
			if (pArgs.NewHotNode != null)
			{
				if (HotNodeChanged != null)
				{
					TOCItem item = (TOCItem)((BindableNode)pArgs.NewHotNode).BoundObject;
					HotNodeChanged(item, new System.EventArgs());
				}
			}
		}

		private void FlexibleTreeView_DoubleClick(object sender, EventArgs e)
		{
			OpenHtmlFile();
		}
		
		/// <summary>
		/// Raised only when a handler is attached, a node is selected and its HtmlFile is
		/// non-empty.
		/// </summary>
		public void OpenHtmlFile()
		{
			if (this.OpenHtmlPage != null)
			{
			    if (ftvContentTree.SelectedNode != null)
			    {
			        TOCItem item = (TOCItem)((BindableNode)ftvContentTree.SelectedNode).BoundObject;
			        string s = item.HtmlFile;
			        if (s != null && s.Length > 0)
			        {
			            OpenHtmlPage(item, new System.EventArgs());
			        }
			    }
			}
		}
		
		public void OpenNewHtmlFile()
		{
			if (this.OpenNewHtmlPage != null)
			{
			    if (ftvContentTree.SelectedNode != null)
			    {
			        TOCItem item = (TOCItem)((BindableNode)ftvContentTree.SelectedNode).BoundObject;
			        // Parent is reset from the tree node's parent before the event, so handlers
			        // see the current parent item.
			        if (item.ParentId != null)
			        {
			        	item.Parent = (TOCItem)((BindableNode)ftvContentTree.SelectedNode.Parent).BoundObject;
			        }
			        string s = item.HtmlFile;
			        if (s != null && s.Length > 0)
			        {
			            OpenNewHtmlPage(item, new System.EventArgs());
			        }
			    }
			}
		}

		/// <summary>
		/// fileName is relative to BasePath. Only the exact name help.htm is refused, compared
		/// case-insensitively; "sub\help.htm" passes. Container and insert position come from the
		/// tree's DragDropState.
		/// </summary>
		public void DropHtmlFile(string fileName)
		{
			if (fileName.ToLower() == "help.htm")
			{
				Utils.ShowMessage("Help.htm is the browser based help frame page. You cannot use this page as a normal topic page in your help project",
					DevComponents.DotNetBar.eTaskDialogIcon.ShieldError,
					"Help Editor",
					"HTML Page not accepted",
					DevComponents.DotNetBar.eTaskDialogButton.Ok);
				return;
			}
			
			// Check whether the dragged node is being dropped on an node
			
			Node containerNode = null;
			System.Collections.IList source = (System.Collections.IList)ftvContentTree.DataBinding.DataSource;
			Node targetnode = ftvContentTree.DragDropState.TargetNode;
			int? parentnodeid;
			parentnodeid = null;

			int targetindex = 0;
			int index = 0;

			eDropPosition pos = 0;

			// Holds the Index of the container and then of each of its ancestors: entry 0 is the
			// container and the last entry is its top-level ancestor. Refresh rebuilds the nodes,
			// so this path is used afterwards to find the container again.
			List<int> indexes = null;
			if (targetnode != null)
			{
				// We are dropping node around/on another node
				
				pos = ftvContentTree.DragDropState.Position;
				targetindex = 0;
				// Over makes the new item a child of the real target; Before and After make it a
				// sibling under the target's parent. A top-level target has no parent, so Root is
				// used and parentnodeid stays null.
				if (pos == eDropPosition.Over)
				{
					containerNode = ftvContentTree.DragDropState.RealTargetNode;
				}
				else
				{
					containerNode = targetnode.Parent;
				}
				if (containerNode != null)
				{
					parentnodeid = ((TOCItem)((BindableNode)containerNode).BoundObject).Id;
				}
				else containerNode = ftvContentTree.Root;
				
				// Position of the target item in the flat list, not in the tree; Before inserts at
				// this position and After right after it.
				index = IndexOf(((TOCItem)((BindableNode)targetnode).BoundObject));
				indexes = new List<int>();
				indexes.Add(containerNode.Index);
				Node check = containerNode.Parent;
				if (check != null)
				{
					do
					{
						indexes.Add(check.Index);
						check = check.Parent;
					}
					while (check != null);
				}
			}
			TOCItem item = new TOCItem();
			
			// Extract the article name from the html file, if it exists, or shape
			// it from the filename.
			
			string articlename = string.Empty;
			string htmlFile = System.IO.Path.Combine(BasePath, fileName);
			if (File.Exists(htmlFile))
			{
				articlename = Utils.GetHtmlFileTitle(new FileInfo(htmlFile));
			}
			
			// Example fallback: "getting_started.htm" becomes the title "getting started".
			if (articlename == null || articlename.Length == 0)
			{
				// Assume file didn't have a <title> tag, or it was empty,
				// and make up a title from the Url
				
				articlename = System.IO.Path.GetFileNameWithoutExtension(fileName).Replace("_", " ");
			}
			
			item.Name = articlename;
			item.Local = fileName;
			item.ParentId = parentnodeid;

			if (parentnodeid != null) item.Parent = (TOCItem)((BindableNode)containerNode).BoundObject;
			
			item.Id = NewId();
			// Over appends to the end of the list, so the item lands as the container's last
			// child, which the selection below relies on.
			switch (pos)
			{
				case eDropPosition.Over:
					source.Add(item);
					break;
				case eDropPosition.Before:
					source.Insert(index, item);
					// targetindex predicts the new node's index among its siblings: the target's
					// old index for Before, one past it for After.
					targetindex = targetnode.Index;
					break;
				case eDropPosition.After:
					source.Insert(index+1, item);
					targetindex = targetnode.Index + 1;
					break;
				default:
					break;
			}

			try
			{
				// Refresh failures are shown through ReportError instead of being thrown to the
				// drag source.
				ftvContentTree.DataBinding.Refresh();
			}
			catch (Exception e)
			{
				ReportError(e);
			}
			
			// Walks back down from the top-level ancestor, expanding each level. Example: indexes
			// [2, 0] opens Nodes[0] first, then its child Nodes[2], which is the container.
			if (indexes != null)
			{
				// Trace expansion back to first node
	
				int lastindex = indexes.Count - 1;
				
				// A Root container needs no expansion; its children are already visible.
				if (containerNode != ftvContentTree.Root)
				{
					containerNode = ftvContentTree.Nodes[indexes[lastindex]];
					containerNode.Expanded = true;
					if (lastindex > 0)
					{
						do
						{
							lastindex--;
							containerNode = containerNode.Nodes[indexes[lastindex]];
							containerNode.Expanded = true;
						}
						while (lastindex > 0);
					}
				}
				if (containerNode.Nodes.Count > 0)
				{
					if (pos == eDropPosition.Over) // Over
					{
						containerNode.Nodes[containerNode.Nodes.Count-1].Select();
					}
					else
					{
						containerNode.Nodes[targetindex].Select();
					}
				}
			}
			else
			{
				// Without a recorded path the first root node is selected instead.
				containerNode = ftvContentTree.Root;
				if (containerNode.Nodes.Count > 0) containerNode.Nodes[0].Select();
			}
			this.Focus();

			// If the container ended up empty, SelectedNode may be null.
			if (ftvContentTree.SelectedNode != null) ftvContentTree.SelectedNode.EnsureVisible();
			InvokeTreeChanged();
		}

		/// <summary>
		/// Returns the index inside this.DataSource of the
		/// specified object.
		/// </summary>
		/// <remarks>
		/// If the value is not found, a -1 is returned.
		/// </remarks>
		private int IndexOf(object value)
		{
			// Retrieve the dataSource

			System.Collections.IList dataSource = (System.Collections.IList)this.ftvContentTree.DataBinding.DataSource;

			// Look for the first instance
			int val = -1;
			for (int i = 0; i < dataSource.Count; i++)
			{
				// Compares by reference, so an equal but distinct TOCItem is not found.
				if (dataSource[i] == value) 
				{
					val = i;
					break;
				}
			}
			return val;
		}

		/// <summary>
		/// The extension is lowercased first, so ".HTM" matches; an empty extension never does.
		/// </summary>
		private bool IsHtmlFile(string fileExtension)
		{
			string[] htmlTypes =
				{
					".htm", ".html"
				};
			List<string> types = new List<string>(htmlTypes);
			return types.Exists(p => (p.Trim() == fileExtension.ToLower()));
		}

		/// <summary>
		/// Linear scan returning the first match; null when nothing is bound or no Id matches.
		/// </summary>
		public TOCItem GetTOCItemById(int id)
		{
			TOCItem item = null;
			if (TOCItems == null) return item;
			foreach(TOCItem scan in TOCItems)
			{
				if (scan.Id == id)
				{
					item = scan;
					break;
				}
			}
			return item;
		}

		public void InvokeNodeRemoved()
		{
			if (NodeRemoved != null)
			{
				NodeRemoved(ftvContentTree, new System.EventArgs());
			}
		}

		public void InvokeNodeInserted()
		{
			if (NodeInserted != null)
			{
				NodeInserted(ftvContentTree, new System.EventArgs());
			}
		}
		
		public void InvokeNodeEdited()
		{
			if (NodeEdited != null)
			{
				NodeEdited(ftvContentTree, new System.EventArgs());
			}
		}

		public void InvokeTreeChanged()
		{
			if (TreeChanged != null)
			{
				TreeChanged(ftvContentTree, new System.EventArgs());
			}
		}
		
		private void FlexibleTreeView_DragStarting(FlexibleTreeView pTreeview, DragStartingEventArgsEx pArgs)
		{
		}
		
		/// <summary>
		/// One past the largest Id, or 0 for an empty list. Example: Ids 0, 3, 1 give 4.
		/// </summary>
		private int NewId()
		{
			int nid = 0;
			foreach (TOCItem item in (List<TOCItem>)ftvContentTree.DataBinding.DataSource)
			{
				if (item.Id >= nid) nid = item.Id + 1;
			}
			return nid;
		}

		private List<string> GetHtmlFiles()
		{
			List<string> htmlFiles = new List<string>();
			if (TOCItems == null) return htmlFiles;

			foreach (TOCItem item in TOCItems)
			{
				AddFileToFilelist(item.HtmlFile, htmlFiles);
			}
			
			return htmlFiles;
		}
		
		/// <summary>
		/// Names that are not rooted, do not start with ".." and are not UNC paths are joined to
		/// BasePath. The file is added only if it exists and the exact path string is not already
		/// listed.
		/// </summary>
		private void AddFileToFilelist(string filename, List<string> htmlFiles)
		{
			if (filename != null)
			{
				if (filename.Length > 0)
				{
					if (!System.IO.Path.IsPathRooted(filename) &&
					    !filename.StartsWith("..") &&
					    !filename.StartsWith("\\\\"))
					{
						filename = Path.Combine(BasePath, filename);
					}
					if (File.Exists(filename))
					{
						if (!htmlFiles.Contains(filename))
						{
							htmlFiles.Add(filename);
						}
					}
				}
			}
		}
		
		/// <summary>
		/// Appends every descendant of node to _nodes in pre-order.
		/// </summary>
		private void EnumChildNodes(Node node)
		{
			if (node.Nodes == null) return;
			if (node.ChildrenCount == 0) return;
			
			foreach(Node item in node.Nodes)
			{
				_nodes.Add(item);
				EnumChildNodes(item);
			}
		}

		/// <summary>
		/// On the before-action pass every key is marked handled. For F2 a rename dialog opens, and
		/// the name is changed and NodeEdited raised only when the culture-aware CompareTo sees a
		/// different title.
		/// </summary>
		private void ftvContentTree_KeyUp(FlexibleTreeView pTreeview, KeyEventArgsEx pArgs)
		{
			if (pArgs.IsBeforeAction)
			{
				pArgs.Handled = true;
				
				switch(pArgs.KeyData)
				{
					case Keys.F2:
						if (pTreeview.SelectedNode != null)
						{
							TOCItem item = (TOCItem)((BindableNode)pTreeview.SelectedNode).BoundObject;
							NewPageForm p = new NewPageForm(true);
							p.EditTextTitle = item.Name;
							if (p.ShowDialog() == DialogResult.OK)
							{
								if (item.Name.CompareTo(p.EditTextTitle) != 0)
								{
									pTreeview.BeginUpdate();
									item.Name = p.EditTextTitle;
									pTreeview.EndUpdate();
									InvokeNodeEdited();
								}
							}
						}
						break;
					default:
						break;
				}
			}
		}
		
		/// <summary>
		/// Matches by reference across all nodes; when found the node is expanded, selected and
		/// scrolled into view, otherwise nothing happens.
		/// </summary>
		public void SelectItem(TOCItem tocItem)
		{
			Node node = null;
			foreach(Node item in ftvContentTree.Root.AllNodes)
			{
				if ((TOCItem)((BindableNode)item).BoundObject == tocItem)
				{
					node = item;
					break;
				}
			}
			if (node != null)
			{
				node.FullExpand();
				node.Select();
				node.EnsureVisible();
			}
		}
		
		private void ReportError(Exception ex)
		{
			string errorMessage = "There was an error in HtmlHelpContentTree.HtmlHelpContentTreeControl. " +
				"This may be due to a programming bug.";
			string advice = "Try alternative methods of performing the same action.";
			string result = "The action you requested was not performed.";
			string reference = string.Empty;
			Utils.ReportError(ex, errorMessage, advice, result, reference);
		}

		/// <summary>
		/// Removes the item from the data source and refreshes; unlike RemoveNode, the remaining
		/// Ids are not renumbered.
		/// </summary>
		public void RemoveTOCItem(TOCItem tocItem)
		{
			((System.Collections.Generic.List<TOCItem>)ftvContentTree.DataBinding.DataSource).Remove(tocItem);
			ftvContentTree.DataBinding.Refresh();
			InvokeNodeRemoved();
		}

		/// <summary>
		/// The node is detached from the tree first, so BindingRefresh rebuilds the list from the
		/// remaining nodes only.
		/// </summary>
		public void RemoveNode(Node node)
		{
			node.Detach(false);
			node = null;
			InvokeNodeRemoved();
			BindingRefresh();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		
		/// <summary>
		/// The tree's Name "ftvContentTree" is the name DragDrop compares against to recognise
		/// moves inside this tree.
		/// </summary>
		private void InitializeComponent()
		{
			this.ftvContentTree = new ARMSoft.FlexibleTreeView.FlexibleTreeView();
			this.SuspendLayout();

			this.ftvContentTree.DragDropOptions.AllowDrag = true;
			this.ftvContentTree.DragDropOptions.AllowDrop = true;
			this.ftvContentTree.Dock = DockStyle.Fill;
			this.ftvContentTree.Location = new System.Drawing.Point(0, 0);
			this.ftvContentTree.Name = "ftvContentTree";
			this.ftvContentTree.Options.Column.AutoFitColumns = true;
			this.ftvContentTree.Options.Column.ShowColumnHeader = false;
			this.ftvContentTree.Options.Node.AutoCollapseMode = eNodeExpansionMode.NeverCollapse;
			this.ftvContentTree.Options.Node.AutoExpandMode = eNodeExpansionMode.NeverExpand;
			this.ftvContentTree.Size = new System.Drawing.Size(150, 150);
			this.ftvContentTree.StateImages.GroupCollapsed = global::HtmlHelpContentTree.Properties.Resources.book_closed;
			this.ftvContentTree.StateImages.GroupExpanded = global::HtmlHelpContentTree.Properties.Resources.book_open;
			this.ftvContentTree.TabIndex = 0;
			this.ftvContentTree.Text = "flexibleTreeView1";
			this.ftvContentTree.DragOver += new System.Windows.Forms.DragEventHandler(this.ftvContentTree_DragOver);
			this.ftvContentTree.DoubleClick += new System.EventHandler(this.FlexibleTreeView_DoubleClick);
			this.ftvContentTree.MouseDown += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.MouseActionArgs>(this.FlexibleTreeView_MouseDown);
			this.ftvContentTree.DataSourceChanged += new ARMSoft.FlexibleTreeView.TreeEventHandler(this.FlexibleTreeView_DataSourceChanged);
			this.ftvContentTree.HotNodeChanged += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.HotNodeChangedEventArgs>(this.FlexibleTreeView_HotNodeChanged);
			this.ftvContentTree.FocusedNodeChanged += new ARMSoft.FlexibleTreeView.TreeEventHandler(this.FlexibleTreeView_FocusedNodeChanged);
			this.ftvContentTree.DragDrop += new System.Windows.Forms.DragEventHandler(this.FlexibleTreeView_DragDrop);
			this.ftvContentTree.KeyUp += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.KeyEventArgsEx>(this.ftvContentTree_KeyUp);
			this.ftvContentTree.DragStarting += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.DragStartingEventArgsEx>(this.FlexibleTreeView_DragStarting);
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.ftvContentTree);
			this.Name = "HtmlHelpContentTreeControl";
			this.ResumeLayout(false);

		}
		
		#endregion
		
	}
}
