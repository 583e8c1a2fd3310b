/*
 * Shows a help index as a tree by binding a FlexibleTreeView to a flat list of IndexItem records,
 * which is read from an HHK file and written back to one. The tree builds its hierarchy from each
 * item's Id and ParentId, so changes are made on the list and then shown by refreshing the
 * binding; BindingRefresh puts the selection back by position. Keywords come in from dropped text,
 * from the empty-area context menu, from the F2 edit form and in batches through UpdateKeywords,
 * which matches keywords and pages case-insensitively. After a change, the Invoke methods raise
 * the specific event and then TreeChanged, so a host can listen to TreeChanged alone. LoadHHK has
 * to run before the list-based operations, because _indexList stays null until the parser fills
 * it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Web;
using lorbetec;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;
using ARMSoft.FlexibleTreeView.Data.Nodes;

namespace HtmlHelpContentTree
{
    /// <summary>
    /// UserControl that holds the index tree plus a button placed off-screen at -1000,-1000, and
    /// exposes events that the hosting form subscribes to.
    /// </summary>
    public class HtmlHelpIndexTreeControl : UserControl
    {
        System.ComponentModel.IContainer components = null; 
        /// <summary>
        /// Path of the loaded HHK file; empty means nothing is loaded. BasePath is derived from it,
        /// and the context menu stays disabled while it is empty.
        /// </summary>
        string _hhkFile = string.Empty;
        /// <summary>
        /// Flat list returned by the parser. After ParseHhkFile it is the same object as
        /// DataBinding.DataSource, so changes made through either reference are seen by both.
        /// </summary>
        private List<IndexItem> _indexList = null;
        /// <summary>
        /// Set false at the start of every DragOver; a TextDragOver subscriber or the node-move
        /// branch sets it true to accept the drag.
        /// </summary>
        bool _allowDrop = false;
        /// <summary>
        /// Page a dropped keyword is linked to. DragOver clears it on each call, so a TextDragOver
        /// subscriber is where it can be filled in before DragDrop reads it.
        /// </summary>
        string _currentPage = string.Empty;
        /// <summary>
        /// Filled by the parser by reference and handed unchanged to the writer, so whatever the
        /// parser captured is written out again on save.
        /// </summary>
        string _properties = "";

        public FlexibleTreeView ftvIndexTree;
        private Button buttonDummy;

        [Description("Occurs before saving.")]
        public event EventHandler BeforeSaved;

        [Description("Occurs after doubleclick on node.")]
        public event EventHandler OpenHtmlPage;

        [Description("Occurs after the node has edited.")]
        public event EventHandler NodeEdited;

        [Description("Occurs after the node has removed.")]
        public event EventHandler NodeRemoved;
        
        [Description("Occurs after the node has inserted.")]
        public event EventHandler NodeInserted;

        [Description("Occurs after the tree has changed.")]
        public event EventHandler TreeChanged;

        /// <summary>
        /// Raised during DragOver with the original DragEventArgs when dropped text passes the
        /// duplicate and position checks; the drop is allowed only if a subscriber sets
        /// AllowTextDrop to true.
        /// </summary>
        public event EventHandler TextDragOver;

        #region Constructor / Dispose
        public HtmlHelpIndexTreeControl()
        {
            InitializeComponent();
            // These names must match IndexItem's Id and ParentId properties; the tree uses them to
            // nest items whose ParentId equals another item's Id.
            ftvIndexTree.DataBinding.KeyFieldName = "Id";
            ftvIndexTree.DataBinding.ParentFieldName = "ParentId";
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ftvIndexTree = new FlexibleTreeView();
            this.buttonDummy = new Button();
            this.SuspendLayout();
            // 
            // ftvIndexTree
            // 
            this.ftvIndexTree.Colors.Text.Disabled = Color.Black;
            this.ftvIndexTree.Colors.Text.Enabled = Color.Black;
            this.ftvIndexTree.Dock = DockStyle.Fill;
            this.ftvIndexTree.DragDropOptions.AllowDrag = true;
            this.ftvIndexTree.DragDropOptions.AllowDrop = true;
            this.ftvIndexTree.Location = new Point(0, 0);
            this.ftvIndexTree.Name = "ftvIndexTree";
            this.ftvIndexTree.Options.Appearance.ShowChildPlusMinus = false;
            this.ftvIndexTree.Options.Appearance.ShowLines = false;
            this.ftvIndexTree.Options.Appearance.ShowRootPlusMinus = false;
            this.ftvIndexTree.Options.Column.AutoFitColumns = true;
            this.ftvIndexTree.Options.Column.ShowColumnHeader = false;
            this.ftvIndexTree.Options.Column.ShowSortArrow = false;
            this.ftvIndexTree.Options.Node.AlwaysExpanded = true;
            this.ftvIndexTree.Options.Node.AutoCollapseMode = eNodeExpansionMode.None;
            this.ftvIndexTree.Options.Node.AutoExpandMode = eNodeExpansionMode.None;
            this.ftvIndexTree.Size = new Size(150, 150);
            this.ftvIndexTree.TabIndex = 0;
            this.ftvIndexTree.Text = "flexibleTreeView1";
            this.ftvIndexTree.DragOver += new DragEventHandler(this.ftvIndexTree_DragOver);
            this.ftvIndexTree.DoubleClick += new EventHandler(this.ftvIndexTree_DoubleClick);
            this.ftvIndexTree.MouseDown += new TreeEventHandler<MouseActionArgs>(this.ftvIndexTree_MouseDown);
            this.ftvIndexTree.DragDrop += new DragEventHandler(this.ftvIndexTree_DragDrop);
            this.ftvIndexTree.KeyUp += new TreeEventHandler<KeyEventArgsEx>(this.ftvIndexTree_KeyUp);
            // 
            // buttonDummy
            // 
            this.buttonDummy.Location = new Point(-1000, -1000);
            this.buttonDummy.Name = "buttonDummy";
            this.buttonDummy.Size = new Size(75, 23);
            this.buttonDummy.TabIndex = 1;
            this.buttonDummy.Text = "buttonDummy";
            this.buttonDummy.UseVisualStyleBackColor = true;
            // 
            // HtmlHelpIndexTreeControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.buttonDummy);
            this.Controls.Add(this.ftvIndexTree);
            this.Name = "HtmlHelpIndexTreeControl";
            this.ResumeLayout(false);
        }
        #endregion

        #region Properties
        /// <summary>
        /// Returns the bound list itself, not a copy; it is null before loading and after Clear.
        /// </summary>
        public List<IndexItem> IndexItems
        {
            get
            {
                FlexibleTreeView tree = ftvIndexTree;
                return (List<IndexItem>)tree.DataBinding.DataSource;
            }
        }

        public string CurrentPage
        {
            get { return _currentPage; }
            set { _currentPage = value; }
        }

        public bool AllowTextDrop
        {
            get { return _allowDrop; }
            set { _allowDrop = value; }
        }

        public string HHKFile
        {
            get { return _hhkFile; }
        }

        public string BasePath
        {
            get
            {
                // Directory of the HHK file, e.g. "C:\help\index.hhk" gives "C:\help"; relative
                // topic files are resolved against it, and it is empty when no file is loaded.
                string path = String.IsNullOrEmpty(_hhkFile) ? string.Empty : Path.GetDirectoryName(_hhkFile);
                return path;
            }
        }

        /// <summary>
        /// Rebuilt from the current list on each access, so it reflects any edits.
        /// </summary>
        public List<string> HtmlFiles
        {
            get
            {
                return GetHtmlFiles();
            }
        }


        public FlexibleTreeView IndexTree
        {
            get { return ftvIndexTree; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// clears the tree
        /// </summary>
        public void Clear()
        {
            // Drops the binding and forgets the file name; because _hhkFile becomes empty,
            // right-clicks stop showing menus until the next load.
            ftvIndexTree.DataBinding.DataSource = null;
            ftvIndexTree.DataBinding.Refresh();
            _hhkFile = string.Empty;
        }

        /// <summary>
        /// loads the specified hhk file
        /// </summary>
        /// <param name="FileName">filename with path</param>
        public void LoadHHK(string FileName)
        {
            // Stored before parsing so that BasePath is already valid once the list is bound.
            _hhkFile = FileName;
            ParseHhkFile(FileName);
        }

        /// <summary>
        /// writes the hhk file
        /// </summary>
        /// <param name="FileName"></param>
        public void WriteHHK(string FileName)
        {
            // Empty names and non-existent target directories cause a silent return, and
            // BeforeSaved is not raised in those cases.
            if (String.IsNullOrEmpty(FileName)) return;
            if (!Directory.Exists(Path.GetDirectoryName(FileName))) return;

            // Raised before writing so subscribers can still change items; the sender is the tree,
            // not this control.
            if (BeforeSaved != null)
            {
                BeforeSaved(ftvIndexTree, new EventArgs());
            }

            // The writer reads the content from the tree and receives the properties text kept
            // from parsing.
            HHKWriter.WriteHHK(FileName, ftvIndexTree, _properties);
        }

        /// <summary>
        /// parses the whole helphInde file
        /// </summary>
        /// <param name="FileName"></param>
        private void ParseHhkFile(string FileName)
        {
            // Empties the tree before the new list is bound, so nodes from a previous file do not
            // remain.
            ftvIndexTree.Clear();
            // Replaces the list and, by reference, the stored properties text with the values from
            // the new file.
            _indexList = HHKParser.ParseHHK(FileName, ref _properties);
            
            // bind
            ftvIndexTree.DataBinding.DataSource = _indexList;
            ftvIndexTree.DataBinding.ReadOnly = true;
            ftvIndexTree.DataBinding.Refresh();
            ftvIndexTree.DataBinding.BidirectionalMode = true;

            // Drag and drop are switched on again after every load, using the same settings as at
            // construction.
            ftvIndexTree.DragDropOptions.AllowDrag = true;
            ftvIndexTree.DragDropOptions.AllowDrop = true;
        }

        /// <summary>
        /// extracts all html-urls and returns the list
        /// </summary>
        private List<string> GetHtmlFiles()
        {
            List<String> list = new List<string>();
            // An empty list is returned when nothing is loaded, so callers never get null.
            if (_indexList == null) return list;

            foreach (IndexItem item in _indexList)
            {
                // Items without a topic collection contribute no files.
                if (item.Topics == null) continue;

                foreach (IndexTopic topic in item.Topics)
                {
                    // The helper resolves each name, keeps only existing files and skips
                    // duplicates.
                    AddFileToFilelist(topic.HtmlFile, list);
                }
            }
            return list;
        }

        /// <summary>
        /// invokes the event NodeRemoved
        /// </summary>
        public void InvokeNodeRemoved()
        {
            // Each Invoke method raises its own event first and then TreeChanged, so a TreeChanged
            // subscriber sees every kind of change.
            if (NodeRemoved != null)
            {
                NodeRemoved(ftvIndexTree, new EventArgs());
            }
            InvokeTreeChanged();
        }

        /// <summary>
        /// invokes the event NodeInserted
        /// </summary>
        public void InvokeNodeInserted()
        {
            if (NodeInserted != null)
            {
                NodeInserted(ftvIndexTree, new EventArgs());
            }
            InvokeTreeChanged();
        }

        /// <summary>
        /// invokes the event NodeEdited
        /// </summary>
        public void InvokeNodeEdited()
        {
            if (NodeEdited != null)
            {
                NodeEdited(ftvIndexTree, new EventArgs());
            }
            InvokeTreeChanged();
        }

        /// <summary>
        /// invokes the event TreeChanged
        /// </summary>
        public void InvokeTreeChanged()
        {
            // The sender passed is the tree control, not this UserControl.
            if (TreeChanged != null)
            {
                TreeChanged(ftvIndexTree, new EventArgs());
            }
        }

        /// <summary>
        /// handler for dropping the text into the tree, adding text as keyword
        /// </summary>
        private void ftvIndexTree_DragDrop(object sender, DragEventArgs e)
        {
            // Text drops add a keyword. Any other drop, such as a node moved within the tree, only
            // reports TreeChanged.
            if (e.Data.GetData("Text") != null)
            {
                string keyword;
                keyword = e.Data.GetData("Text").ToString();
                // Trimmed the same way as in DragOver, so both handlers judge the same string;
                // whitespace-only text is ignored.
                keyword = keyword.Trim();
                if (keyword.Length > 0)
                {
                    // code for dragging the selected text into the index
                    if (AddDroppedTextAsKeyword(keyword, CurrentPage))
                    {
                        // TreeChanged is raised only when the keyword was actually inserted.
                        InvokeTreeChanged();
                    }
                }
            }
            else
            {
                InvokeTreeChanged();
            }
        }

        /// <summary>
        /// handler for dragging items over the tree, checks text for valid drop
        /// </summary>
        private void ftvIndexTree_DragOver(object sender, DragEventArgs e)
        {
            // Acceptance is decided again on every DragOver call, so state from an earlier
            // position never carries over.
            AllowTextDrop = false;
            _currentPage = string.Empty;

            string keyword;
            if (e.Data.GetData("Text") != null)
            {
                keyword = e.Data.GetData("Text").ToString().Trim();

                if (keyword.Length > 0)
                {
                    // 1. text is already in tree, do not allow adding this
                    if (Utils.FindIndexItem(keyword, _indexList) != null)
                    {
                        // Text that already exists as a keyword is refused outright.
                        e.Effect = DragDropEffects.None;
                        return;
                    }

                    // only drop before or after indices not after
                    if (ftvIndexTree.DragDropState.Position != eDropPosition.Inside)
                    {
                        // The drop target is looked up in the list by the Id of its bound node.
                        int id = (int)((BindableNode)ftvIndexTree.DragDropState.TargetNode).Id;
                        IndexItem item = GetIndexItemById(id);
                        // Only top-level items can serve as targets for text drops.
                        if (item.ParentId == null)
                        {
                            // Dropping After a top-level item that has children is refused;
                            // dropping Before any top-level item, or After a childless one, goes
                            // on to the subscriber check.
                            if (item.Children.Count <= 0 || ftvIndexTree.DragDropState.Position != eDropPosition.After)
                            {

                                // Without a TextDragOver subscriber AllowTextDrop stays false, and
                                // the final check below sets the effect to None.
                                if (TextDragOver != null)
                                {
                                    TextDragOver(sender, e);
                                    if (AllowTextDrop)
                                    {
                                        e.Effect = DragDropEffects.Copy;
                                    }
                                }
                            }
                        }
                    }

                }
            }
            else
            {
                FlexibleTreeView tree = (FlexibleTreeView)sender;
                if (e.Data.GetData(typeof(DragDropContent)) is DragDropContent DragDropContent)
                {
                    if (((Control) DragDropContent.Treeview).Name == "ftvIndexTree") // new check, otherwise all trees are accepting drop
                    {
                        // Only drags of exactly one node that come from a tree named
                        // "ftvIndexTree" are accepted as moves; multi-node drags are refused.
                        if (DragDropContent.Nodes.Count == 1)
                        {
                            // AllowTextDrop is reused as the accept flag here so that the final
                            // check does not cancel the Move effect.
                            AllowTextDrop = true;
                            e.Effect = DragDropEffects.Move;
                        }
                    }
                }
            }

            // Every path that did not set the flag ends with no drop effect.
            if (!AllowTextDrop)
            {
                e.Effect = DragDropEffects.None;
        }
        }

        /// <summary>
        /// adds a keyword and the specified text, creates a new key
        /// </summary>
        /// <param name="keyword">word that will be displayed in the tree</param>
        /// <param name="htmlPage">html page which will be refered to and shown</param>
        public void AddTextAsKeyword(string keyword, string htmlPage)
        {
            // check for duplicates
            IndexItem item = Utils.CreateIndexItem(keyword, htmlPage, BasePath, _indexList, true);

            // When CreateIndexItem returns null, nothing is added and no event is raised.
            if (item != null)
            {
                // append keyword to end of list
                _indexList.Add(item);

                // A failing refresh is reported rather than thrown, and TreeChanged is still
                // raised afterwards.
                try
                {
                    ftvIndexTree.DataBinding.Refresh();
                }
                catch (Exception ex)
                {
                    ReportError(ex);
                }

                InvokeTreeChanged();

                // scroll to node (not showing children)
                ftvIndexTree.Nodes[ftvIndexTree.Nodes.Count - 1].Select(true);
                // Selects the last top-level node, where the appended item is expected to appear,
                // and scrolls it into view.
                ftvIndexTree.SelectedNode.EnsureVisible();
            }
        }

        /// <summary>
        /// add dropped text as keyword to the tree
        /// </summary>
        /// <param name="keyword">one keyword</param>
        /// <param name="htmlPage">on which page was it dropped</param>
        public bool AddDroppedTextAsKeyword(string keyword, string htmlPage)
        {
            bool bRet = false;
            string caption = Path.GetFileNameWithoutExtension(htmlPage);

            // Drop position and target are read from the tree's drag state while the drop is still
            // being handled.
            eDropPosition pos = ftvIndexTree.DragDropState.Position;
            int id = (int)((BindableNode)ftvIndexTree.DragDropState.TargetNode).Id;

            IndexItem item = Utils.CreateIndexItem(keyword, htmlPage, BasePath, _indexList, true);

            if (item != null)
            {
                // Worked example: a target at list index 3 gives insertion at 3 for Before, where
                // the new item takes the target's slot, and at 4 for After.
                int? pos2 = GetIndexOfIndexItemById(id);
                if (pos == eDropPosition.After)
                {
                    pos2 = pos2 + 1;
                }

                // A null index means the target Id was not found, so nothing is inserted and false
                // is returned.
                if (pos2 != null)
                {
                    _indexList.Insert(pos2.Value, item);
                    bRet = true;
                }

                // The refresh is needed because inserting into the list alone does not change what
                // the tree shows.
                if (bRet)
                {
                    // repaint tree (important!)
                    try
                    {
                        ftvIndexTree.DataBinding.Refresh();
                    }
                    catch (Exception ex)
                    {
                        ReportError(ex);
                    }
                }
            }
            // The caller raises TreeChanged only when this is true.
            return bRet;
        }

        /// <summary>
        /// fires the event OpenHtmlPage, opens the selected page
        /// </summary>
        private void ftvIndexTree_DoubleClick(object sender, EventArgs e)
        {
            OpenHtmlFile();
        }

        /// <summary>
        /// opens the selected helphinde-html entry
        /// </summary>
        public void OpenHtmlFile()
        {
            // Stays 0 for single-topic items, so the first topic is the one passed on.
            int selectedIndex = 0;
            // With no OpenHtmlPage subscriber nothing happens at all, not even the topic selection
            // dialog.
            if (OpenHtmlPage != null)
            {
                if (ftvIndexTree.SelectedNode != null)
                {
                    int id = (int)((BindableNode)ftvIndexTree.SelectedNode).Id;
                    IndexItem itemClicked = GetIndexItemById(id);

                    if (itemClicked == null) return; // in this case node doesn't exist, we may stop

                    string htmlfile = "";
                    // One topic opens directly; with several, SelectForm lists each topic's file
                    // with the first preselected and the user picks one.
                    if (itemClicked.Topics.Count == 1)
                    {
                        htmlfile = ((IndexTopic)itemClicked.Topics[0]).HtmlFile;
                    }
                    else
                    {
                        // Ask user which topic he wants to see
                        SelectForm f = new SelectForm();
                        for (int i = 0; i < itemClicked.Topics.Count; i++)
                        {
                            f.AddTopic(((IndexTopic)itemClicked.Topics[i]).HtmlFile);
                        }

                        f.SelectFirstTopic();
                        // A cancelled dialog leaves htmlfile empty, so the event below is not
                        // raised.
                        if (f.ShowDialog() == DialogResult.OK)
                        {
                            htmlfile = f.SelectedTopic();
                            selectedIndex = f.SelectedTopicIndex();
                        }
                    }

                    if (htmlfile.Length > 0)
                    {
                        // The chosen IndexTopic is passed as the sender, so subscribers must cast
                        // the sender to get the file.
                        OpenHtmlPage((IndexTopic)itemClicked.Topics[selectedIndex], new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// gets the indexitem for the requested node
        /// </summary>
        /// <param name="id">unique id of the koeword</param>
        /// <returns></returns>
        private IndexItem GetIndexItemById(int id)
        {
            // Linear search that returns the first item with the Id, or null if there is none.
            IndexItem ret = null;
            for (int i = 0; i < _indexList.Count; i++)
            {
                if (_indexList[i].Id == id)
                {
                    ret = _indexList[i];
                    break;
                }
            }

            return ret;
        }

        /// <summary>
        /// gets the index of a item for a node
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        private int? GetIndexOfIndexItemById(int id)
        {
            // Returns the item's position in the flat list, which AddDroppedTextAsKeyword uses as
            // the insertion point, or null if the Id is absent.
            int? ret = null;

            for (int i = 0; i < _indexList.Count; i++)
            {
                if (_indexList[i].Id == id)
                {
                    ret = i;
                    break;
                }
            }

            return ret;
        }
        #endregion

        #region contextmenu

        /// <summary>
        /// shows the context menu if appropriate
        /// </summary>
        private void ftvIndexTree_MouseDown(FlexibleTreeView pTreeview, MouseActionArgs pArgs)
        {
            // No context menu is shown until an HHK file has been loaded.
            if (_hhkFile == null || _hhkFile.Length == 0) return;
            // The tree-relative click point is converted to screen coordinates because
            // ContextMenuStrip.Show with a Point expects screen coordinates.
            Point pos = ftvIndexTree.PointToScreen(pArgs.Location);

            // Reacts after the tree has handled the right-click: on a node, the node menu from
            // BoundNode is shown; on empty space, the add-index menu.
            if ((pArgs.Button == MouseButtons.Right) && (pArgs.IsBeforeAction == false) && (pArgs.Node != null))
            {
                BoundNode bn = new BoundNode(this, pArgs.Node);
                bn.ShowContextMenu(pos);
            }
            else if ((pArgs.Button == MouseButtons.Right) && (pArgs.IsBeforeAction == false) && (pArgs.Node == null))
            {
                ShowContextMenu(pos);
            }
        }

        /// <summary>
        /// ContextMenu for the tree (empty area) shows add new index option
        /// </summary>
        private ContextMenuStrip _contextMenu;
        private void ShowContextMenu(Point location)
        {
            // A new menu is built on every call and replaces the one stored in the field.
            _contextMenu = new ContextMenuStrip();

            ToolStripMenuItem item = new ToolStripMenuItem("&Add new Index...");
            item.Click += new EventHandler(AddIndex_Click);

            _contextMenu.Items.Add(item);

            _contextMenu.Show(location, ToolStripDropDownDirection.BelowRight);
        }

        private void AddIndex_Click(object sender, EventArgs e)
        {
            IndexItem itemNew = null;

            // A null item opens the form for creating a new keyword, with BasePath for resolving
            // its files.
            KeywordForm form = new KeywordForm(null, BasePath);
            if (form.ShowDialog() == DialogResult.OK)
            {
                itemNew = form.IndexItem;
                // The new item is appended at the end of the list, so it becomes a top-level node
                // unless the form set a ParentId.
                _indexList.Add(itemNew);

                // refresh treeview
                BindingRefresh();

                // Also raises TreeChanged.
                InvokeNodeInserted();
            }
        }
        #endregion

        /// <summary>
        /// maps the download-list (_indexList) to the treeview
        /// </summary>
        public void TreeRefresh()
        {
            // The copy is taken first because DataSource is the same list as _indexList after
            // loading, so clearing it would otherwise lose every item before re-adding.
            List<IndexItem> items = new List<IndexItem>(_indexList);
            ((List<IndexItem>)ftvIndexTree.DataBinding.DataSource).Clear();
            foreach (IndexItem item in items)
            {
                ((List<IndexItem>)ftvIndexTree.DataBinding.DataSource).Add(item);
            }
        }

        /// <summary>
        /// refreshes the tree but restores selection
        /// </summary>
        public void BindingRefresh()
        {
            // The selection is recorded as child indexes from the selected node upward, e.g. the
            // third child of the fifth top-level node gives [2, 4], so it can be found again after
            // the rebuild.
            Node traversor = null;
            List<int> path = new List<int>();
            if (ftvIndexTree.SelectedNode != null)
            {
                traversor = ftvIndexTree.SelectedNode;
                do
                {
                    path.Add(traversor.Index);
                    traversor = traversor.Parent;
                }
                while (traversor != null);
            }

            try
            {
                // Refresh errors are reported, and restoring the selection is still attempted.
                ftvIndexTree.DataBinding.Refresh();
            }
            catch (Exception ex)
            {
                ReportError(ex);
            }

            // The path is replayed from its last entry down from the root. An index past the end
            // clamps to the last child, e.g. a recorded 4 with only three children gives child 2;
            // a node without children keeps the current node.
            if (path.Count > 0)
            {
                traversor = ftvIndexTree.Root;
                int pathPointer = path.Count;
                do
                {
                    pathPointer--;
                    if (traversor.Nodes.Count > 0 && path[pathPointer] > traversor.Nodes.Count - 1)
                        traversor = traversor.Nodes[traversor.Nodes.Count - 1];
                    else if (traversor.Nodes.Count != 0)
                        traversor = traversor.Nodes[path[pathPointer]];
                    try
                    {
                        if (traversor != null)
                        {
                            // Every node along the way is selected and expanded if it has
                            // children, so the deepest reachable node ends up selected; errors
                            // here are ignored.
                            traversor.Select();

                            if (traversor.Nodes.Count > 0)
                                traversor.Expanded = true;
                        }
                    }
                    catch
                    {
                    }
                } while (pathPointer > 0);
            }

            // Scrolls so the restored selection is visible.
            if (ftvIndexTree.SelectedNode != null)
                ftvIndexTree.SelectedNode.EnsureVisible();

            return;
        }

        /// <summary>
        /// Returns all keywords for the matching htmlfile
        /// </summary>
        /// <param name="htmlFile">filename of the current shown page</param>
        /// <returns>list with all keywords for this page</returns>
        public List<string> GetPageIndexEntries(string htmlFile)
        {
            // Only top-level items count, and file names are compared ignoring case under the
            // current culture. A keyword is added once per matching topic, so an item with two
            // matching topics appears twice.
            List<string> list = new List<string>();
            if (_indexList == null) return list;

            foreach (IndexItem item in _indexList)
            {
                if (item.ParentId != null)
                    continue;
                foreach (IndexTopic topic in item.Topics)
                {
                    if (topic.HtmlFile.Equals(htmlFile, StringComparison.CurrentCultureIgnoreCase))
                    {
                        list.Add(item.KeyWord);
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Update indexEntries and saves them whith title (H1 tag)
        /// </summary>
        /// <param name="removeKeywords">certain keywords which will be removed from the list</param>
        /// <param name="addKeywords">certain keywords which will be added to the list</param>
        /// <param name="htmlFile">filename of the current shown page</param>
        public void UpdateKeywords(List<string> removeKeywords, List<string> addKeywords, string htmlFile)
        {
            // Set as soon as either list has entries, even if no keyword actually matched.
            bool bModified = false;
            if (removeKeywords != null)
            {
                // All removals run before all additions, so a keyword that is in both lists ends
                // up present.
                foreach (string sword in removeKeywords)
                {
                    string keyword = sword; // need own string because of deletion to locate right node
                    RemoveKeyword(keyword, htmlFile);
                    bModified = true;
                }
            }

            if (addKeywords != null)
            {
                foreach (string sword in addKeywords)
                {
                    string keyword = sword; // need own string because of deletion to locate right node
                    AddKeyword(keyword, htmlFile);
                    bModified = true;
                }
            }

            if (bModified)
            {
                // One refresh and one TreeChanged cover the whole batch.
                BindingRefresh();
                InvokeTreeChanged();
            }
        }

        /// <summary>
        /// removes a keyword if it is in the treelist
        /// </summary>
        /// <param name="keyword"></param>
        private void RemoveKeyword(string keyword, string htmlFile)
        {
            // Only the first item whose keyword matches and that has a topic for this page is
            // removed. The whole item goes, including topics for other pages, and the immediate
            // return ends the enumeration right after the list is modified.
            foreach (IndexItem item in _indexList)
            {
                if (item.KeyWord.Equals(keyword, StringComparison.CurrentCultureIgnoreCase))
                {
                    foreach (IndexTopic topic in item.Topics)
                    {
                        if (topic.HtmlFile.Equals(htmlFile, StringComparison.CurrentCultureIgnoreCase))
                        {
                            _indexList.Remove(item);
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// adds a keyword if it is not already in the treelist
        /// </summary>
        /// <param name="keyword"></param>
        private void AddKeyword(string keyword, string htmlFile)
        {
            string title;
            IndexTopic topic;

            // different handling for keyword-condition in index item
            foreach (IndexItem item in _indexList)
            {
                // Only top-level items are matched against the keyword.
                if (item.ParentId == null)
                {
                    if (item.KeyWord.Equals(keyword, StringComparison.CurrentCultureIgnoreCase))
                    {
                        // keyword is in list, check htmlfile
                        if (Utils.IsTopicExist(item, htmlFile) == false)
                        {
                            // add simply a new entry
                            title = Utils.GetTitle(Path.Combine(BasePath, htmlFile));

                            // The title is taken from the HTML file found at BasePath combined
                            // with the page name.
                            topic = new IndexTopic(title, htmlFile);

                            item.Topics.Add(topic);
                        }
                        else
                        {
                            // ignore
                        }

                        // Returning here means a matching keyword never leads to a second item,
                        // whether or not a topic was added.
                        return;
                    }
                }
            }

            // manually register parent and keyword
            NewIndexItem(keyword, htmlFile, null);
        }

        /// <summary>
        /// creates a new node and adds it to the hhk list
        /// </summary>
        /// <param name="keyWord">word shown in the content tree</param>
        /// <param name="htmlFile">path and filename to the html document</param>
        /// <param name="parent">parent node or null</param>
        private void NewIndexItem(string keyWord, string htmlFile, IndexItem parent)
        {
            // Builds one item with a single topic for the page; the caller is responsible for
            // refreshing the tree.
            IndexItem item = new IndexItem();
            item.KeyWord = keyWord;
            // The new Id is computed from the bound list, which is the same list the item is added
            // to below.
            item.Id = Utils.NewIndexId((List<IndexItem>)ftvIndexTree.DataBinding.DataSource);
            // A null parent leaves ParentId unset, making the item a top-level keyword.
            if (parent != null)
                item.ParentId = parent.Id;

            // add helphinde topic
            string title = Utils.GetTitle(Path.Combine(BasePath, htmlFile));

            IndexTopic topic = new IndexTopic(title, htmlFile);

            item.Topics.Add(topic);

            _indexList.Add(item);
        }

        /// <summary>
        /// enables or disables the tree
        /// </summary>
        /// <param name="value"></param>
        public void TreeEnabled(bool value)
        {
            this.ftvIndexTree.Enabled = value;
        }

        /// <summary>
        /// adds a file to a given collection of filenames
        /// </summary>
        /// <param name="filename">path and filename</param>
        /// <param name="htmlFiles">list of files</param>
        private void AddFileToFilelist(string filename, List<string> htmlFiles)
        {
            // Null or empty names are ignored.
            if (filename == null)
                return;

            if (filename.Length == 0)
                return;

            // Relative names are joined to BasePath, e.g. "topics\a.htm" with "C:\help" gives
            // "C:\help\topics\a.htm". Rooted names, names starting with "..", and UNC names
            // starting with "\\" are kept as given.
            if (!Path.IsPathRooted(filename) && !filename.StartsWith("..") && !filename.StartsWith(@"\\"))
            {
                filename = System.IO.Path.Combine(BasePath, filename);
            }

            // Only files that exist are listed, and duplicates are skipped using exact,
            // case-sensitive string comparison.
            if (File.Exists(filename))
            {
                if (!htmlFiles.Contains(filename))
                {
                    htmlFiles.Add(filename);
                }
            }
        }

        private void ftvIndexTree_KeyUp(FlexibleTreeView pTreeview, KeyEventArgsEx pArgs)
        {
            // Acts only in the before-action phase, and marks every key handled in that phase, not
            // only F2.
            if (!pArgs.IsBeforeAction)
                return;
            pArgs.Handled = true;

            if (pArgs.KeyData == Keys.F2) // edit item
            {
                if (pTreeview.SelectedNode != null)
                {
                    BindableNode bn = (BindableNode)pTreeview.SelectedNode;
                    int id = (int)bn.Id;
                    // The item is looked up by the node's Id directly in the bound list.
                    IList list = (IList)pTreeview.DataBinding.DataSource;
                    IndexItem item = null;
                    for (int i = 0; i < list.Count; i++)
                    {
                        if (((IndexItem)list[i]).Id == id)
                        {
                            item = (IndexItem)list[i];
                            break;
                        }
                    }

                    if (item == null) return;

                    // The form edits the item in place; only when it reports Dirty does the tree
                    // refresh and NodeEdited fire.
                    KeywordForm form = new KeywordForm(item, BasePath);
                    if (form.ShowDialog() == DialogResult.OK)
                    {
                        if (form.Dirty)
                        {
                            BindingRefresh();
                            InvokeNodeEdited();
                        }
                    }
                }
            }
        }

        public void SelectItem(IndexItem indexItem)
        {
            Node foundNode = null;

            // Searches every node for the one bound to this exact instance (reference equality),
            // then expands it, selects it and scrolls to it.
            foreach (Node n in ((Node)ftvIndexTree.Root).AllNodes)
            {
                if ((IndexItem)((BindableNode)n).BoundObject == indexItem)
                {
                    foundNode = n;
                    break;
                }
            }
            if (foundNode != null)
            {
                foundNode.FullExpand();
                foundNode.Select();
                foundNode.EnsureVisible();
            }
        }

        /// <summary>
        /// Gives an error message.
        /// </summary>
        /// <param name="ex">Exception - can be null</param>
        private void ReportError(Exception ex)
        {
            // The three messages and an empty file name are passed to the shared error reporter
            // together with the exception.
            string what = "There was an error in HtmlHelpContentTree.HtmlHelpIndexTreeControl. This may be due to a programming bug.";
            string alternativeBrowser = "Try alternative methods of performing the same action.";
            string contact = "The action you requested was not performed.";
            string fileName = "";

            lorbetec.Utils.ReportError(ex, what, alternativeBrowser, contact, fileName);
        }

        /// <summary>
        /// Removes every topic whose path, resolved against BasePath, equals the given file
        /// ignoring case. Any item left with no topics, including one that had none before, is
        /// removed as well; e.g. an item with a.htm and b.htm keeps b.htm, but one with only a.htm
        /// disappears.
        /// </summary>
        public void RemoveReferencesToFile(string fullFilename)
        {
            List<IndexItem> removeList = new List<IndexItem>();
            foreach (IndexItem item in (List<IndexItem>)ftvIndexTree.DataBinding.DataSource)
            {
                IndexItem item2 = item;
                List<IndexTopic> removeList2 = new List<IndexTopic>();
                foreach (IndexTopic topic in item2.Topics)
                {
                    IndexTopic topic2 = topic;
                    string path = Path.Combine(BasePath, topic2.HtmlFile);
                    if (path.ToLower() == fullFilename.ToLower())
                    {
                        removeList2.Add(topic2);
                    }
                }

                // Matches are collected first and removed after the loop, so the topic collection
                // is not changed while it is being enumerated.
                foreach (IndexTopic topic3 in removeList2)
                {
                    IndexTopic topic4 = topic3;
                    item2.Topics.Remove(topic4);
                }

                if (item2.Topics.Count == 0)
                {
                    removeList.Add(item2);
                }
            }

            foreach (IndexItem item3 in removeList)
            {
                IndexItem item4 = item3;
                ((List<IndexItem>)ftvIndexTree.DataBinding.DataSource).Remove(item4);
            }
            removeList.Clear();

            // Refreshes the tree; this method raises no change event.
            BindingRefresh();
        }

        public void RemoveIndexItem(IndexItem indexItem)
        {
            ((List<IndexItem>)ftvIndexTree.DataBinding.DataSource).Remove(indexItem);
            // NodeRemoved and TreeChanged are raised before the tree is refreshed.
            InvokeNodeRemoved();
            BindingRefresh();
        }

        public void Sort()
        {
            // Does nothing when the tree has no columns.
            if (IndexTree.Columns == null || IndexTree.Columns.Count == 0)
                return;
            //to trigger a sort we must change the sortable property
            IndexTree.Columns[0].Sortable = false;
            IndexTree.Columns[0].Sortable = true;
            // Sorts ascending on the first column and reports the reorder through TreeChanged.
            IndexTree.Columns[0].SortOrder = SortOrder.Ascending;
            InvokeTreeChanged();
        }
    }
}
