/*
 * Shows a project folder as a tree in a WinForms control. Folder contents are read from disk the
 * first time a folder is expanded, and image files get a thumbnail with EXIF text. From a
 * right-click menu, by drag and drop or with F2, the user can open, preview, cut, copy, paste,
 * rename, delete and move files and folders. RootFolder must be set before InitializeData runs,
 * which builds the root node and then restores the saved column layout. Cut and Copy store a
 * FileInfo or DirectoryInfo with a copy state, and Paste reads that pair later. The host answers
 * the Query events by setting IsSelectedFileOpened or IsSelectedFolderUsed during the call, and
 * reads OldFileName and NewFileName inside its FileMoved handler.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Security.AccessControl;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Column;
using ARMSoft.FlexibleTreeView.NodeControls;
using ARMSoft.FlexibleTreeView.Nodes;
using DevComponents.DotNetBar;
using lorbetec;
using Microsoft.Win32;


namespace MultimediaExplorer
{
    /// <summary>
    /// ftvProjectFolder, panel1 and panOptions are not declared in this class and come from
    /// VisualControl. Every handler below works on ftvProjectFolder.
    /// </summary>
    public class MultimediaExplorerControl : VisualControl
    {
        /// <summary>
        /// Positions must match the order of items in contextMenu.Items set in InitializeComponent,
        /// because ShowContextMenu casts these values to indexes. Adding or reordering a menu item
        /// without updating this enum makes the wrong item change.
        /// </summary>
        private enum ContextMenuItems
        {
            CreateFolder,
            Open,
            OpenWith,
            /// <summary>
            /// ShowContextMenu never hides or disables this item, so every node, the project root
            /// included, offers Open folder location.
            /// </summary>
            OpenLocation,
            Preview,
            /// <summary>
            /// Only a file's menu recomputes this separator. For the root and for folders it stays
            /// visible after the reset.
            /// </summary>
            Separator1,
            Cut,
            Copy,
            Paste,
            /// <summary>
            /// This separator is hidden only for the project root.
            /// </summary>
            Separator2,
            Delete,
            Rename
        }

        /// <summary>
        /// Cut and Copy set the state before the clipboard object is stored. The state stays set
        /// after a paste and changes only on the next Cut or Copy.
        /// </summary>
        private enum CopyState
        {
            Nothing,
            Cut,
            Copy
        }

        /// <summary>
        /// Marks a node whose preview was already attempted and gave no thumbnail. Without it, a
        /// non-image or unreadable file would be loaded again on every measure pass. Measure and
        /// paint skip it.
        /// </summary>
        private System.Drawing.Image _fakeImage = new System.Drawing.Bitmap(1, 1);
        /// <summary>
        /// Set only through RootFolder. While it is empty, InitializeData leaves the tree with no
        /// nodes at all.
        /// </summary>
        private string _rootFolder = string.Empty;
        /// <summary>
        /// Holds either a FileInfo or a DirectoryInfo. The paste code branches on the runtime type
        /// name.
        /// </summary>
        private object _clipboard = null;
        /// <summary>
        /// The paste methods compare against Copy and Cut only. With Nothing, neither branch runs.
        /// </summary>
        private CopyState _copyState = CopyState.Nothing;
        /// <summary>
        /// Null until the first right click on a previewable file. PopupPanel_SizeChanged and
        /// menuItemPreview_Click both read Node and Location from it.
        /// </summary>
        private MouseActionArgs _mouseActionArgs;
        /// <summary>
        /// Built in InitializeData around a SizeablePanel whose first child control is the HTML
        /// editor. The popup-showing handler hands it to the tree and loads the file into that
        /// editor.
        /// </summary>
        private ControlContainer ContextPopup;
        /// <summary>
        /// Set by the QueryFileOpened handler while it is being raised from FileOperationEnabled;
        /// read right after the call returns.
        /// </summary>
        private bool _isSelectedFileOpened = false;
        /// <summary>
        /// Set by the QueryFolderUsed handler while it is being raised from FolderOperationEnabled;
        /// read right after the call returns.
        /// </summary>
        private bool _isSelectedFolderUsed = false;
        /// <summary>
        /// Filled just before FileMoved is raised, so handlers read the full old and new paths here
        /// rather than from the event arguments.
        /// </summary>
        private string _oldFileName = string.Empty;
        /// <summary>
        /// Like _oldFileName, it keeps its value after the event until the next move that the user
        /// confirms with Yes.
        /// </summary>
        private string _newFileName = string.Empty;

        /// <summary>
        /// Kept under the user's ApplicationData folder. SaveLayout deletes and rewrites it, and
        /// LoadLayout deletes it when reading fails.
        /// </summary>
        private string _settingsFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                  "BrireRen\\ProjectExplorer.dat");

        // NodeControls
        private NodeTextBox ncDescription;
        /// <summary>
        /// In virtual mode this icon control gets its image from
        /// tvSampleContent_NodeControlValueGet rather than from a data field.
        /// </summary>
        private NodeImage ncFileIcon;
        /// <summary>
        /// The format handler matches its DataFieldName, "Size", to decide when to format a value
        /// as a file size.
        /// </summary>
        private NodeNumeric ncFileSize;
        /// <summary>
        /// The format handler matches its DataFieldName, "ChangeDate", to apply the date format.
        /// </summary>
        private NodeDateTime ncFileChangeDateTime;
        private NodeExpandablePanel ncFileInfo;
        /// <summary>
        /// Hidden, and used only as the anchor for Popup calls that show ContextPopup at a node.
        /// </summary>
        private NodePopupContainer pcContextPopup;
        private ContextMenuStrip contextMenu;
        private ToolStripMenuItem menuItemOpen;
        private ToolStripMenuItem menuItemPreview;
        private ToolStripSeparator menuSeparator1;
        private ToolStripMenuItem menuItemCut;
        private ToolStripMenuItem menuItemCopy;
        private ToolStripMenuItem menuItemPaste;
        private ToolStripSeparator menuSeparator2;
        private ToolStripMenuItem menuItemDelete;
        private ToolStripMenuItem menuItemRename;
        private ToolStripMenuItem menuItemCreateFolder;
        /// <summary>
        /// Editable but set invisible in InitializeComponent. Renaming goes through ItemRename and
        /// an input box instead.
        /// </summary>
        private NodeTextBox ncFilename;
        private ToolStripMenuItem menuItemOpenWith;
        private ToolStripMenuItem menuItemOpenFolder;

        /// <summary>
        /// Holds the full source path of the last move confirmed with Yes. It is meant to be read
        /// inside a FileMoved handler.
        /// </summary>
        public string OldFileName
        {
            get { return _oldFileName; }
        }

        public string NewFileName
        {
            get { return _newFileName; }
        }

        /// <summary>
        /// Write-only. A new value takes effect only when InitializeData runs again.
        /// </summary>
        public string RootFolder
        {
            set { _rootFolder = value; }
        }

        /// <summary>
        /// Write-only, and meant to be set by a QueryFileOpened handler. Setting true disables
        /// Delete, Rename and Cut for the file queried.
        /// </summary>
        public bool IsSelectedFileOpened
        {
            set { _isSelectedFileOpened = value; }
        }

        /// <summary>
        /// Write-only, and meant to be set by a QueryFolderUsed handler. Setting true disables
        /// Delete, Rename and Cut for the folder queried.
        /// </summary>
        public bool IsSelectedFolderUsed
        {
            set { _isSelectedFolderUsed = value; }
        }

        /// <summary>
        /// Builds a new list from the current selection on every read.
        /// </summary>
        public List<string> SelectedHtmlFiles
        {
            get { return GetSelectedHtmlFiles(); }
        }

        /// <summary>
        /// The sender is the full path string of the HTML file, not this control.
        /// </summary>
        [Description("Occurs after doubleclick on node (html file).")]
        public event EventHandler OpenHtmlPage;

        /// <summary>
        /// Both query events pass the node's full path as sender and an empty EventArgs. The
        /// handler runs synchronously before the menu is shown.
        /// </summary>
        public event EventHandler QueryFileOpened;
        public event EventHandler QueryFolderUsed;
        /// <summary>
        /// The sender is this control, and the paths are in OldFileName and NewFileName.
        /// </summary>
        public event EventHandler FileMoved;
        /// <summary>
        /// The sender is the full path of the file moved to the Recycle Bin.
        /// </summary>
        public event EventHandler FileDeleted;

        public MultimediaExplorerControl()
        {
            // This builds the columns, node controls and menu that the enum indexes and the layout
            // keys depend on.
            InitializeComponent();
        }

        #region Initialization

        protected override void InitializeData()
        {
            // BeginUpdate and EndUpdate group the whole rebuild into one redraw.
            base.InitializeData();
            ftvProjectFolder.BeginUpdate();
            // Clear removes every node, so a second call rebuilds the tree from disk.
            ftvProjectFolder.Clear();

            FileNode root;
            if (_rootFolder.Length > 0)
            {
                // The project folder becomes the single top node. SelectFile and the level-0
                // checks in the context menu rely on it being Root.Nodes[0].
                root = (FileNode) CreateNode(_rootFolder, ftvProjectFolder.Root, Properties.Resources.folder_open);
                root.ObjectType = eDiskObjectType.Folder;
                root.ChangeDate = Directory.GetLastWriteTime(_rootFolder);
                // Fills the first level under the project node. Deeper folders are loaded later by
                // tvSampleContent_NodeExpanding.
                DiskManager.FillFiles(this, root, _rootFolder);
            }

            // The expanding handler is attached only further down, so this expansion keeps the
            // children FillFiles just added and does not load them again.
            if (ftvProjectFolder.Root.HasChildren)
                ftvProjectFolder.Root.Nodes[0].Expanded = true;

            // Sets the initial sort to ascending by name. A sort order saved in the layout file
            // can replace it when LoadLayout runs at the end.
            ftvProjectFolder.Columns["Name"].SortOrder = SortOrder.Ascending;
            // Keeps the initial name ordering fixed. Nodes loaded later are sorted on their own in
            // the expanding handler.
            ftvProjectFolder.FreezeSortResult();

            // Attached after the initial fill, so lazy loading applies only to folders the user
            // expands later.
            ftvProjectFolder.NodeExpanding += tvSampleContent_NodeExpanding;
            ftvProjectFolder.EndUpdate();

            SizeablePanel panPopupContents = new SizeablePanel();
            panPopupContents.Size = new Size(310, 210);
            // Subscribed after the starting size is set, so that assignment does not run the
            // handler, which reads _mouseActionArgs.
            panPopupContents.SizeChanged += PopupPanel_SizeChanged;

            quavitra.HtmlEditorControl ctlCellContents = new quavitra.HtmlEditorControl();
            ctlCellContents.Size = new Size(300, 200);
            // Setting Parent makes the editor the panel's first child control, which is the
            // Controls[0] the popup-showing handler casts.
            ctlCellContents.Parent = panPopupContents;
            ctlCellContents.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            // create the popup container
            ContextPopup = new ControlContainer(panPopupContents);
            // The popup takes the panel's starting size, 310 by 210, which leaves a 10-pixel
            // margin around the 300 by 200 editor.
            ContextPopup.Size = ContextPopup.Control.Size;

            // Runs last, after the columns exist and the default sort is set, so saved widths,
            // visibility and sort orders override them.
            LoadLayout();
        }

        #region Layout
        /// <summary>
        /// Writes the width, position, visibility, auto-size and sort order of the four named
        /// columns.
        /// </summary>
        public void SaveLayout()
        {
            // Any failure, such as a missing column name or a file that cannot be written, is
            // reported in a message box and not rethrown.
            try
            {
                // The old file is removed first, so the saved file holds only the values written
                // below.
                if (File.Exists(_settingsFile))
                {
                    File.Delete(_settingsFile);
                }
                Settings layoutSettings = new Settings(_settingsFile);
                // Keys follow the pattern Column<name>.<property>. LoadLayout reads the same
                // twenty keys, five for each of the four columns.
                layoutSettings.SaveSetting("ColumnName.Width", ftvProjectFolder.Columns["Name"].Width, true);
                layoutSettings.SaveSetting("ColumnName.Index", ftvProjectFolder.Columns["Name"].Index, true);
                layoutSettings.SaveSetting("ColumnName.Visible", ftvProjectFolder.Columns["Name"].Visible, true);
                layoutSettings.SaveSetting("ColumnName.AutoSize", ftvProjectFolder.Columns["Name"].AutoSize, true);
                layoutSettings.SaveSetting("ColumnName.SortOrder", ftvProjectFolder.Columns["Name"].SortOrder, true);
                layoutSettings.SaveSetting("ColumnModifyDate.Width", ftvProjectFolder.Columns["ModifyDate"].Width, true);
                layoutSettings.SaveSetting("ColumnModifyDate.Index", ftvProjectFolder.Columns["ModifyDate"].Index, true);
                layoutSettings.SaveSetting("ColumnModifyDate.Visible", ftvProjectFolder.Columns["ModifyDate"].Visible, true);
                layoutSettings.SaveSetting("ColumnModifyDate.AutoSize", ftvProjectFolder.Columns["ModifyDate"].AutoSize, true);
                layoutSettings.SaveSetting("ColumnModifyDate.SortOrder", ftvProjectFolder.Columns["ModifyDate"].SortOrder, true);
                layoutSettings.SaveSetting("ColumnType.Width", ftvProjectFolder.Columns["Type"].Width, true);
                layoutSettings.SaveSetting("ColumnType.Index", ftvProjectFolder.Columns["Type"].Index, true);
                layoutSettings.SaveSetting("ColumnType.Visible", ftvProjectFolder.Columns["Type"].Visible, true);
                layoutSettings.SaveSetting("ColumnType.AutoSize", ftvProjectFolder.Columns["Type"].AutoSize, true);
                layoutSettings.SaveSetting("ColumnType.SortOrder", ftvProjectFolder.Columns["Type"].SortOrder, true);
                layoutSettings.SaveSetting("ColumnSize.Width", ftvProjectFolder.Columns["Size"].Width, true);
                layoutSettings.SaveSetting("ColumnSize.Index", ftvProjectFolder.Columns["Size"].Index, true);
                layoutSettings.SaveSetting("ColumnSize.Visible", ftvProjectFolder.Columns["Size"].Visible, true);
                layoutSettings.SaveSetting("ColumnSize.AutoSize", ftvProjectFolder.Columns["Size"].AutoSize, true);
                layoutSettings.SaveSetting("ColumnSize.SortOrder", ftvProjectFolder.Columns["Size"].SortOrder, true);
                layoutSettings.SaveSettings();
            }
            catch(Exception ex)
            {
                Utils.ShowErrorMessage(ex, "MultimediaExplorer.SaveLayout()");
            }
        }

        /// <summary>
        /// Restores column settings saved by SaveLayout. A missing key falls back to the column's
        /// current value.
        /// </summary>
        public void LoadLayout()
        {
            // Without a file, the designer values from InitializeComponent stay in place.
            if (File.Exists(_settingsFile))
            {
                bool loadingProblem = false;
                try
                {
                    Settings layoutSettings = new Settings(_settingsFile);
                    // Each read passes the column's current value as the default. The explicit
                    // cast unboxes the result, so a stored value of another type throws and is
                    // handled by the catch below.
                    ftvProjectFolder.Columns["Name"].Width = (int)layoutSettings.GetSetting("ColumnName.Width", ftvProjectFolder.Columns["Name"].Width);
                    ftvProjectFolder.Columns["Name"].Index = (int)layoutSettings.GetSetting("ColumnName.Index", ftvProjectFolder.Columns["Name"].Index);
                    ftvProjectFolder.Columns["Name"].Visible = (bool)layoutSettings.GetSetting("ColumnName.Visible", ftvProjectFolder.Columns["Name"].Visible);
                    ftvProjectFolder.Columns["Name"].AutoSize = (bool)layoutSettings.GetSetting("ColumnName.AutoSize", ftvProjectFolder.Columns["Name"].AutoSize);
                    ftvProjectFolder.Columns["Name"].SortOrder = (SortOrder)layoutSettings.GetSetting("ColumnName.SortOrder", ftvProjectFolder.Columns["Name"].SortOrder);
                    ftvProjectFolder.Columns["ModifyDate"].Width = (int)layoutSettings.GetSetting("ColumnModifyDate.Width", ftvProjectFolder.Columns["ModifyDate"].Width);
                    ftvProjectFolder.Columns["ModifyDate"].Index = (int)layoutSettings.GetSetting("ColumnModifyDate.Index", ftvProjectFolder.Columns["ModifyDate"].Index);
                    ftvProjectFolder.Columns["ModifyDate"].Visible = (bool)layoutSettings.GetSetting("ColumnModifyDate.Visible", ftvProjectFolder.Columns["ModifyDate"].Visible);
                    ftvProjectFolder.Columns["ModifyDate"].AutoSize = (bool)layoutSettings.GetSetting("ColumnModifyDate.AutoSize", ftvProjectFolder.Columns["ModifyDate"].AutoSize);
                    ftvProjectFolder.Columns["ModifyDate"].SortOrder = (SortOrder)layoutSettings.GetSetting("ColumnModifyDate.SortOrder", ftvProjectFolder.Columns["ModifyDate"].SortOrder);
                    ftvProjectFolder.Columns["Type"].Width = (int) layoutSettings.GetSetting("ColumnType.Width", ftvProjectFolder.Columns["Type"].Width);
                    ftvProjectFolder.Columns["Type"].Index = (int)layoutSettings.GetSetting("ColumnType.Index", ftvProjectFolder.Columns["Type"].Index);
                    ftvProjectFolder.Columns["Type"].Visible = (bool)layoutSettings.GetSetting("ColumnType.Visible", ftvProjectFolder.Columns["Type"].Visible);
                    ftvProjectFolder.Columns["Type"].AutoSize = (bool)layoutSettings.GetSetting("ColumnType.AutoSize", ftvProjectFolder.Columns["Type"].AutoSize);
                    ftvProjectFolder.Columns["Type"].SortOrder = (SortOrder)layoutSettings.GetSetting("ColumnType.SortOrder", ftvProjectFolder.Columns["Type"].SortOrder);
                    ftvProjectFolder.Columns["Size"].Width = (int) layoutSettings.GetSetting("ColumnSize.Width", ftvProjectFolder.Columns["Size"].Width);
                    ftvProjectFolder.Columns["Size"].Index = (int)layoutSettings.GetSetting("ColumnSize.Index", ftvProjectFolder.Columns["Size"].Index);
                    ftvProjectFolder.Columns["Size"].Visible = (bool)layoutSettings.GetSetting("ColumnSize.Visible", ftvProjectFolder.Columns["Size"].Visible);
                    ftvProjectFolder.Columns["Size"].AutoSize = (bool)layoutSettings.GetSetting("ColumnSize.AutoSize", ftvProjectFolder.Columns["Size"].AutoSize);
                    ftvProjectFolder.Columns["Size"].SortOrder = (SortOrder)layoutSettings.GetSetting("ColumnSize.SortOrder", ftvProjectFolder.Columns["Size"].SortOrder);
                }
                catch
                {
                    // Any read or cast failure discards the whole file, so the next start uses the
                    // designer defaults instead of failing again.
                    loadingProblem = true;
                }
                // Deletion happens outside the first try, so a failed delete is reported and does
                // not hide the original load failure.
                if (loadingProblem)
                {
                    try
                    {
                        File.Delete(_settingsFile);
                    }
                    catch (Exception ex)
                    {
                        // Only the delete failure is shown. The load problem itself raises no
                        // message.
                        Utils.ShowErrorMessage(ex, "MultimediaExplorer.LoadLayout()");
                    }
                }
            }
        }
        #endregion
        
        #endregion

        /// <summary>
        /// Takes a path relative to the project folder, e.g. "images\logo.png", and walks one tree
        /// level per path part, starting under the root node.
        /// </summary>
        public bool SelectFile(string relativeFilename)
        {
            // The selection is cleared first, so a path that is not found leaves nothing selected.
            ftvProjectFolder.ClearSelection(true);
            // Splits only on the platform separator. The path must use that character, and it must
            // not include the project folder's own name.
            string[] nodesNames = relativeFilename.Split(new char[] { Path.DirectorySeparatorChar });
            // This assumes InitializeData built the project node. The search starts among its
            // children.
            Node selectedNode = ftvProjectFolder.Root.Nodes[0];
            foreach (string nodeName in nodesNames)
            {
                // Returns null if a part has no matching child. The loop then stops and the method
                // returns false.
                selectedNode = selectedNode.FindChildNodeByText<Node>(nodeName, true);
                if (selectedNode == null)
                    break;
                // Expanding each level triggers lazy loading, so the next part can be found among
                // the children.
                selectedNode.Expanded = true;
            }
            // On success the found node becomes the single selection and is scrolled into view.
            if (selectedNode != null && selectedNode != ftvProjectFolder.Root)
            {
                ftvProjectFolder.SelectedNode = selectedNode;
                ftvProjectFolder.SelectedNode.EnsureVisible();
                return true;
            }
            return false;
        }

        #region Events

        /// <summary>
        /// After the popup control resized, change the size of popup control
        /// </summary>
        private void PopupPanel_SizeChanged(object sender, EventArgs e)
        {
            // The popup window follows the panel, so a user resize of the panel resizes the popup.
            ContextPopup.Size = ContextPopup.Control.Size;
            // Shows the popup again so the new size takes effect at the original node and
            // position.
            pcContextPopup.Popup(_mouseActionArgs.Node, _mouseActionArgs.Location);
        }

        /// <summary>
        /// load the children of a node during its expansion
        /// </summary>
        private void tvSampleContent_NodeExpanding(FlexibleTreeView pTreeView, NodeExpandingEventArgs pArgs)
        {
            // A folder's children are read from disk only on its first expansion.
            if (pArgs.Node.LoadOnDemand)
            {
                // Only nodes whose Tag is a DirectoryInfo are loaded. Any other node keeps
                // LoadOnDemand set and its current children.
                DirectoryInfo parentForder = pArgs.Node.Tag as DirectoryInfo;
                if (parentForder !=null)
                {
                    try
                    {
                        // The wait cursor covers the disk read, and the finally block restores it
                        // even if FillFiles throws.
                        Cursor.Current = Cursors.WaitCursor;

                        pTreeView.BeginUpdate();
                        // Existing children are removed before the real contents are filled in.
                        pArgs.Node.Nodes.Clear();

                        // The folder's full path comes from its DirectoryInfo tag, not from the
                        // node's tree path.
                        DiskManager.FillFiles(this, pArgs.Node, parentForder.FullName);

                        // Cleared so that later expansions keep the loaded children and do not
                        // read the disk again.
                        pArgs.Node.LoadOnDemand = false;
                        // Only the freshly loaded level is sorted, by its own ascending order.
                        pArgs.Node.Sort(SortOrder.Ascending);
                        pTreeView.EndUpdate();
                    }
                    finally
                    {
                        Cursor.Current = Cursors.Default;
                    }
                }
            }
        }

        /// <summary>
        /// The measure and paint handlers cast every node to ImageFileNode, so nodes for this tree
        /// must come from here.
        /// </summary>
        public override NodeEx CreateNode()
        {
            return new ImageFileNode();
        }

        /// <summary>
        /// show the formatted controls value
        /// </summary>
        private void tvSampleContent_FormatNodeControlValue(FlexibleTreeView pTreeView, FormatValueEventArgs pArgs)
        {
            // field name to be formatted
            if (pArgs.FieldName == ncFileChangeDateTime.DataFieldName)
            {
                // show datetime in a specific format
                pArgs.FormattedValue = DiskManager.FormatFileDate(pArgs);
            }
            else if (pArgs.FieldName == ncFileSize.DataFieldName)
            {
                // show the weight into bytes kb or mb depending on the length of the file
                pArgs.FormattedValue = DiskManager.FormatFileSize(pArgs);
            }
        }

        /// <summary>
        /// Sorting.NodePostCompareAudit is enabled in InitializeComponent. This handler leaves each
        /// comparison result unchanged.
        /// </summary>
        private void tvSampleContent_NodePostCompareAudit(FlexibleTreeView pTreeView, NodeCompareEventArgs pArgs)
        {
        }

        /// <summary>
        /// Resolve the node icon
        /// </summary>
        private bool tvSampleContent_NodeControlValueGet(FlexibleTreeView pTreeView, NodeControlValueEventArgs pArgs)
        {
            // Every node in this tree is a FileNode, so the cast is expected to succeed for all
            // rows.
            FileNode node = (FileNode)pArgs.Node;

            // Every control other than the icon column, and every file, uses the node's own image.
            // Only folder icons follow the expanded state.
            if (pArgs.NodeControl != ncFileIcon || node.ObjectType != eDiskObjectType.Folder)
            {
                pArgs.Value = node.Image;
            }
            else
            {
                // The folder icon is chosen on each value request, so it switches between open and
                // closed as the node expands and collapses.
                if (node.Expanded)
                    pArgs.Value = Properties.Resources.folder_open;
                else
                    pArgs.Value = Properties.Resources.folder_closed;
            }

            return true;
        }

        /// <summary>
        /// If an image is loaded, draw a thumbnail (and measure it)
        /// </summary>
        private void tvSampleContent_MeasureNodeControlCustomArea(FlexibleTreeView pTreeView, MeasureObjectEventArgs pArgs)
        {
            // The cast relies on CreateNode returning ImageFileNode for every node.
            ImageFileNode node = (ImageFileNode)pArgs.Node;

            // Folders get no custom area, so their rows keep the normal height.
            if (!(node.ObjectInfo is System.IO.FileInfo))
                return;

            // A null thumbnail means no load was tried yet. LoadFilePreview then sets either a
            // real thumbnail or _fakeImage, so each file is read at most once.
            if (node.Thumbnail == null)
            {
                LoadFilePreview(node);
            }

            // Row size is the thumbnail plus a 10-pixel gap plus the EXIF text, with 5 pixels of
            // bottom padding. For example, a 170x115 thumbnail and 120x40 text give a 300x120
            // area.
            if (node.Thumbnail != null && node.Thumbnail != _fakeImage)
            {
                Size imageSize = node.Thumbnail.Size;

                // draw exif info text if it exist
                Size txtSize = DrawImageExifInfo(pArgs.Context, node, pArgs.NodeControl, 0, 0,
                    Exif.Instance.GetImageExifInfo(node.ImageFile), true);

                // Thumbnail and text sit side by side, so the row takes the taller of the two, not
                // their sum.
                imageSize.Height = Math.Max(imageSize.Height, txtSize.Height);
                // This width matches the paint handler, which moves the text right by the
                // thumbnail width plus 10.
                imageSize.Width += 10 + txtSize.Width;
                imageSize.Height += 5;
                pArgs.Size = imageSize;
            }
        }

        /// <summary>
        /// Only the listed image extensions get a real thumbnail, scaled to 170x115. Any other
        /// file, or one that fails to load, is given _fakeImage.
        /// </summary>
        private void LoadFilePreview(FileNode pNode)
        {
            // GetThumbnailImage scales to exactly these sizes without keeping the aspect ratio.
            // For example, a 1000x1000 image becomes a 170x115 thumbnail.
            const int kWidth = 170;
            const int kHeight = 115;
            System.Drawing.Image image = null;
            // Starts as _fakeImage, so any path that does not set a real thumbnail still marks the
            // node as tried.
            System.Drawing.Image thumb = _fakeImage;
            // The same six extensions as IsImageFile.
            List<string> imageExtensions = new List<string>(new string[] { ".bmp", ".jpeg", ".jpg", ".png", ".ico", ".gif" });

            ImageFileNode node = (ImageFileNode)pNode;
            System.IO.FileInfo fi = new FileInfo(node.Path.ToString());
            // The extension is lowercased first, so ".JPG" and ".Png" also match.
            if (imageExtensions.Contains(fi.Extension.ToLower()))
            {
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    // If the file vanished, ImageFromFile returns null and the next call throws.
                    // The empty catch then leaves thumb as _fakeImage.
                    image = ImageFromFile(fi.FullName);
                    // The abort callback is required by the GDI+ signature; it always returns
                    // false.
                    thumb = image.GetThumbnailImage(kWidth, kHeight, new System.Drawing.Image.GetThumbnailImageAbort(FakeCallback), IntPtr.Zero);
                }
                catch (Exception)
                {
                }
                finally
                {
                    Cursor.Current = Cursors.Default;
                }
            }
            // The full image is kept for the EXIF text. It stays null for non-images.
            node.ImageFile = image;
            node.Thumbnail = thumb;
        }

        private System.Drawing.Image ImageFromFile(string imageFilename)
        {
            System.Drawing.Image img = null;

            // A missing file gives null, and LoadFilePreview treats that as a failed load.
            if (File.Exists(imageFilename))
            {
                // libgdiplus (Mono) reads the EXIF tags only from a named file, which it does not keep open
                if (Type.GetType("Mono.Runtime") != null)
                    return System.Drawing.Image.FromFile(imageFilename);
                // The file stream is closed when the using block ends. The image reads only from
                // its own memory copy after that.
                using (FileStream stream = new FileStream(imageFilename, FileMode.Open))
                {
                    // The image keeps its own in-memory copy of the data, which stays open for the
                    // image's lifetime.
                    img = System.Drawing.Image.FromStream(new MemoryStream(new BinaryReader(stream).ReadBytes((int)stream.Length)));
                }
            }
            // Null when the file does not exist, and the loaded image otherwise.
            return img;
        }

        // private method needed for GetThumbnailImage method
        private bool FakeCallback()
        {
            // Returning false tells GDI+ never to abort thumbnail creation.
            return false;
        }

        /// <summary>
        /// One routine serves two passes. In measure mode it returns the text size; in draw mode it
        /// paints at the given position and returns Size.Empty. Both use the node control's font,
        /// so the drawn text fits the measured space.
        /// </summary>
        private Size DrawImageExifInfo(DrawContext pContext, Node pNode, NodeControl pControl, int pXStartPos, int pYStartPos, string pExifInfo, bool pMeasureOnly)
        {
            // measure only?
            Font fontToUse = pControl.GetFont(pNode, pContext);
            if (pMeasureOnly)
                return TextHelper.MeasureText(pExifInfo, pContext, fontToUse);

            // detect text color to use - selected/grayed etc
            Color textColor = pControl.GetTextColor(pNode, pContext);

            // draw
            TextHelper.DrawText(pExifInfo, pContext, new Point(pXStartPos, pYStartPos), fontToUse, textColor);
            // In draw mode the size is not used by the paint handler.
            return Size.Empty;
        }


        /// <summary>
        /// Draw custom node contents
        /// </summary>
        private void tvSampleContent_PaintNodeControlCustomArea(FlexibleTreeView pTreeView, NodeControlDrawEventArgs pArgs)
        {
            // Painting uses the same ImageFileNode cast as measuring.
            ImageFileNode node = (ImageFileNode)pArgs.Node;
            // Drawing starts at the control's top-left corner. The thumbnail goes there, and the
            // text goes there too when there is no thumbnail.
            Point controlLocation = pArgs.Context.Bounds.Location;

            // image
            if (node.Thumbnail != null && node.Thumbnail != _fakeImage)
            {
                // draw image
                pArgs.Context.Graphics.DrawImage(node.Thumbnail, controlLocation.X, controlLocation.Y,
                                                 node.Thumbnail.Width, node.Thumbnail.Height);
                // This matches the 10-pixel gap added when the area is measured, so the text is
                // drawn where its space was reserved.
                controlLocation.X += node.Thumbnail.Width + 10;
            }

            // draw exif info text if it exist
            DrawImageExifInfo(pArgs.Context, node, pArgs.NodeControl, controlLocation.X, controlLocation.Y,
                Exif.Instance.GetImageExifInfo(node.ImageFile), false);
        }

        /// <summary>
        /// Perfom a popup display
        /// </summary>
        private void tvSampleContent_NodeControlPopupShowing(FlexibleTreeView pTreeview, PopupShowingEventArgs pArgs)
        {
            // occurs when popup is evoked

            // we show as popup the cell content
            if (!(((FileNode)(pArgs.Node)).ObjectInfo is FileInfo))
                return;

            // The same container is reused for every file. Only the editor's loaded URL changes.
            pArgs.PopupContent = ContextPopup;
           // The size comes from the panel's current size, so a resize made earlier is kept the
           // next time it opens.
           pArgs.PopupSize = ContextPopup.Control.Size;
           
            // The path of the clicked node is turned into a full file path, which the editor then
            // loads.
            FileInfo fi = new FileInfo(pArgs.Node.Path.ToString());
            ((quavitra.HtmlEditorControl)ContextPopup.Control.Controls[0]).LoadUrl(fi.FullName);
        }
        
        private void tvSampleContent_MouseDown(FlexibleTreeView pTreeview, MouseActionArgs pArgs)
        {
            // Left clicks and clicks on empty space fall through to the tree's default handling.
            if ((pArgs.Button == MouseButtons.Right) && (pArgs.Node != null))
            {
                // The menu appears only for a single selection; with several nodes selected, a
                // right click does nothing here.
                if (pTreeview.SelectedNodesCount == 1)
                {
                    // The menu handlers act on ftvProjectFolder.SelectedNode, not on pArgs.Node.
                    pArgs.Node.Focus();

                    if (((FileNode)pArgs.Node).ObjectType == eDiskObjectType.File)
                    {
                        // show file preview popup
                        FileInfo fi = new FileInfo(pArgs.Node.Path.ToString());
                        // Only .htm, .html and .txt files store the arguments that Preview later
                        // uses.
                        if (AllowPreviewFile(fi.Extension))
                        {
                            // Stored only for previewable files. menuItemPreview_Click later
                            // reuses these arguments to place the popup.
                            pArgs.Handled = true;
                            _mouseActionArgs = pArgs;
                        }
                    }
                    // The menu is shown for files and folders alike, whether or not they can be
                    // previewed.
                    ShowContextMenu(pArgs);
                }
            }
        }

        private void tvSampleContent_MouseDoubleClick(FlexibleTreeView pTreeview, MouseActionArgs pArgs)
        {
            // A double click on empty space does nothing.
            if (pArgs.Node != null)
            {
                if ( ((FileNode) pArgs.Node).ObjectType == eDiskObjectType.File)
                {
                    FileInfo fi = new FileInfo(pArgs.Node.Path.ToString());
                    // Other file types are not opened on double click. They open only through the
                    // menu's Open item.
                    if (IsHtmlFile(fi.Extension))
                    {
                        string filename = fi.FullName;
                        // The existence check skips nodes whose file was removed on disk after the
                        // tree was loaded.
                        if (File.Exists(filename))
                        {
                            OpenHtmlFile(filename);

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Public, so the host can raise the same open request for a path of its own.
        /// </summary>
        public void OpenHtmlFile(string htmlFile)
        {
            if (OpenHtmlPage != null)
            {
                // The path string is the sender. With no subscriber, nothing happens.
                OpenHtmlPage(htmlFile, new EventArgs());
            }
        }

        /// <summary>
        /// Comparison is case-insensitive on the file's side. For example, ".HTML" matches.
        /// </summary>
        private bool AllowPreviewFile(string fileExtension)
        {
            string[] strArr = new string[]  { ".htm", ".html", ".txt" };
            List<string> previewExtensions = new List<string>(strArr);

            // FileInfo.Extension includes the leading dot, so ".txt" is expected. A file with no
            // extension gives an empty string and matches nothing.
            return previewExtensions.Exists(delegate(string p) { return p.Trim() == fileExtension.ToLower(); });
        }

        private bool IsHtmlFile(string fileExtension)
        {
            // The same comparison as AllowPreviewFile, limited to the two HTML extensions. Menu
            // Open and double click both route these files to OpenHtmlPage.
            string[] strArr = new string[] { ".htm", ".html" };
            List<string> previewExtensions = new List<string>(strArr);

            return previewExtensions.Exists(delegate(string p) { return p.Trim() == fileExtension.ToLower(); });
        }

        /// <summary>
        /// Checks the same six extensions that LoadFilePreview accepts, ignoring case on the file's
        /// side.
        /// </summary>
        private bool IsImageFile(string fileExtension)
        {
            string[] strArr = new string[]  { ".bmp", ".jpeg", ".jpg", ".png", ".ico", ".gif" };
            List<string> imageExtensions = new List<string>(strArr);

            return imageExtensions.Exists(delegate(string p) { return p.Trim() == fileExtension.ToLower(); });
        }             

        /// <summary>
        /// Setup the treeviews
        /// </summary>
        public void PrepareTreeviews(Control pParent)
        {
            // If it is a treeview, setup it.
            if (pParent is FlexibleTreeView)
            {
                // The theme is applied before the children are visited, so a treeview's own child
                // controls are searched too.
                ApplySampleTreeSettings((FlexibleTreeView)pParent);
            }

            // Locate other possible treeviews in the container control
            foreach (Control child in pParent.Controls)
            {
                // The recursion visits every nested control depth-first, however deep the
                // container tree is.
                PrepareTreeviews(child);
            }
        }

        /// <summary>
        /// Applies sample settings to the treeview
        /// </summary>
        private void ApplySampleTreeSettings(FlexibleTreeView pTreeview)
        {
            // apply theme and setup
            pTreeview.BeginUpdate();
            // These settings are applied inside one BeginUpdate and EndUpdate pair, so they cause
            // a single redraw.
            pTreeview.Theme = ARMSoft.FlexibleTreeView.Themes.eVisualTheme.Office2007;
            pTreeview.Options.Appearance.AntiAlias = true;
            pTreeview.Colors.Appearance.TreeBorder = Color.FromArgb(39, 65, 118);

            pTreeview.EndUpdate();
        }

        /// <summary>
        /// Validate drag. The drag only was allowed for files
        /// </summary>

        private void tvSampleContent_DragStarting(FlexibleTreeView pTreeview, DragStartingEventArgsEx pArgs)
        {
            // Only one file can be dragged at a time; folders and multiple selections are
            // cancelled.
            if (pArgs.Nodes.Count != 1)
            {
                pArgs.Cancel = true;
            }
            else
            {
                // Reached only when exactly one node is dragged.
                Node node = pArgs.Nodes[0];

                // Folders cannot be dragged, so a drop handles only files.
                if (((FileNode)node).ObjectType != eDiskObjectType.File)
                    pArgs.Cancel = true;
            }
        }

        private List<string> GetSelectedHtmlFiles()
        {
            // Full paths are added in the order of SelectedNodesList. An empty selection gives an
            // empty list.
            List<string> retVal = new List<string>();
            FileInfo fi;
            foreach (Node node in ftvProjectFolder.SelectedNodesList)
            {
                // Only the extension is examined. The path is not checked for existence.
                fi = new FileInfo(node.Path.ToString());
                if (IsHtmlFile(fi.Extension))
                {
                    retVal.Add(fi.FullName);
                }
            }
            return retVal;
        }
        #endregion

        #region Context menu
        /// <summary>
        /// Every item is made visible and enabled first, because the same menu instance keeps its
        /// state from the previous node.
        /// </summary>
        private void ShowContextMenu(MouseActionArgs pArgs)
        {
            // Items are indexed below by ContextMenuItems, so these positions must stay in step
            // with the AddRange order in InitializeComponent.
            foreach (ToolStripItem item in contextMenu.Items)
            {
                item.Visible = true;
                item.Enabled = true;
            }
            // The project root can only receive a new folder, a paste or the open-location action.
            if (pArgs.Node.Level == 0)
            {
                // The chained assignment sets every listed item's Visible to false in one
                // statement.
                contextMenu.Items[(int)ContextMenuItems.OpenWith]. // menuItemOpenWith
                    Visible = contextMenu.Items[(int)ContextMenuItems.Open].
                    Visible = contextMenu.Items[(int)ContextMenuItems.Preview]. // menuItemPreview
                    Visible = contextMenu.Items[(int)ContextMenuItems.Cut]. // menuItemCut
                    Visible = contextMenu.Items[(int)ContextMenuItems.Copy]. // menuItemCopy
                    Visible = contextMenu.Items[(int)ContextMenuItems.Separator2]. // menuSeparator2
                    Visible = contextMenu.Items[(int)ContextMenuItems.Delete]. // menuItemDelete
                    Visible = contextMenu.Items[(int)ContextMenuItems.Rename]. // menuItemRename
                    Visible = false;
            }
            else
            {
                // Delete, Rename and Cut depend on a host answer through QueryFolderUsed, so a
                // folder in use cannot be moved or removed.
                if (((FileNode) pArgs.Node).ObjectType == eDiskObjectType.Folder)
                {
                    // A folder keeps New Folder, Open folder location, Cut, Copy, Paste and
                    // Delete, subject to the enabled checks below.
                    contextMenu.Items[(int)ContextMenuItems.Open].Visible = // menuItemOpen
                    contextMenu.Items[(int)ContextMenuItems.OpenWith].Visible = // menuItemOpenWith
                    contextMenu.Items[(int)ContextMenuItems.Preview].Visible = false;

                    // need to disable cut, delete and rename for folders in use
                    contextMenu.Items[(int)ContextMenuItems.Delete].
                    Enabled = contextMenu.Items[(int)ContextMenuItems.Rename].
                    Enabled = contextMenu.Items[(int)ContextMenuItems.Cut].
                    Enabled = FolderOperationEnabled(pArgs.Node.Path.ToString());
                }
                else if (((FileNode)pArgs.Node).ObjectType == eDiskObjectType.File)
                {
                    FileInfo fi = new FileInfo(pArgs.Node.Path.ToString());

                    // A file cannot hold a new folder, so New Folder is hidden.
                    contextMenu.Items[(int)ContextMenuItems.CreateFolder]. // menuItemCreateFolder
                        Visible = false;

                    contextMenu.Items[(int) ContextMenuItems.OpenWith]. // menuItemOpenWith
                    Visible = contextMenu.Items[(int) ContextMenuItems.Open]. // menuItemOpen
                    Visible = true;

                    // Open needs a registered shell open command, and is never offered for .hhp
                    // files.
                    contextMenu.Items[(int)ContextMenuItems.Open].Enabled = // menuItemOpen
                        (AssociatedApplication(fi.Extension).Length > 0 && fi.Extension != ".hhp");

                    // Preview is offered only for .htm, .html and .txt files.
                    contextMenu.Items[(int)ContextMenuItems.Preview].Visible = // menuItemPreview
                        AllowPreviewFile(fi.Extension);

                    // Open and Open with were just made visible, so for a file this always comes
                    // out true.
                    contextMenu.Items[(int)ContextMenuItems.Separator1].Visible = // menuSeparator1
                        (contextMenu.Items[(int)ContextMenuItems.Open].Visible || contextMenu.Items[(int)ContextMenuItems.OpenWith].Visible) || contextMenu.Items[(int)ContextMenuItems.Preview].Visible;

                    // A file is never a paste target.
                    contextMenu.Items[(int)ContextMenuItems.Paste]. // menuItemPaste
                    Visible = false;

                    // Asks the host once and applies the answer to all three items.
                    contextMenu.Items[(int)ContextMenuItems.Delete].
                    Enabled = contextMenu.Items[(int)ContextMenuItems.Rename].
                    Enabled = contextMenu.Items[(int)ContextMenuItems.Cut].
                    Enabled = FileOperationEnabled(pArgs.Node.Path.ToString());
                }
            }
            // Paste is enabled only when the clipboard content can go into this node.
            if (contextMenu.Items[(int)ContextMenuItems.Paste].Visible)
                contextMenu.Items[(int)ContextMenuItems.Paste].Enabled = PasteEnabled(pArgs);

            // X and Y are in the tree's coordinates, so the menu opens at the click point.
            contextMenu.Show(ftvProjectFolder, pArgs.X, pArgs.Y);
        }

        /// <summary>
        /// The host handler receives the path as sender and must set IsSelectedFileOpened before
        /// returning. With no handler, the last stored value is used.
        /// </summary>
        private bool FileOperationEnabled(string path)
        {
            // With no subscriber, the last value stored in _isSelectedFileOpened decides, which
            // starts as false and so allows the operations.
            if (QueryFileOpened != null)
            {
                QueryFileOpened(path, new EventArgs());
            }
            // The result is inverted: a file reported as opened returns false, which disables
            // Delete, Rename and Cut.
            return !(_isSelectedFileOpened);
        }

        /// <summary>
        /// Works the same way as FileOperationEnabled, but through QueryFolderUsed and
        /// _isSelectedFolderUsed.
        /// </summary>
        private bool FolderOperationEnabled(string path)
        {
            if (QueryFolderUsed != null)
            {
                QueryFolderUsed(path, new EventArgs());
            }
            return !(_isSelectedFolderUsed);
        }


        private bool PasteEnabled(MouseActionArgs pArgs)
        {
            // Paste stays disabled with an empty clipboard or a non-folder target.
            bool pasteEnabled = false;
             if (_clipboard != null)
            {
                // The runtime type name decides the branch, and only these two names are handled.
                if (_clipboard.GetType().Name.Equals("FileInfo"))
                {
                    // A file can be pasted into any folder, including its own; PasteFile then
                    // makes a copy with a free name, or ignores a cut.
                    pasteEnabled = ( ((FileNode) pArgs.Node).ObjectType == eDiskObjectType.Folder);
                }
                else if (_clipboard.GetType().Name.Equals("DirectoryInfo"))
                {
                    if (((FileNode)pArgs.Node).ObjectType == eDiskObjectType.Folder)
                    {
                        // The clipboard object was stored as a DirectoryInfo by CopySelectedNode,
                        // so the cast matches the name test above.
                        DirectoryInfo di = (DirectoryInfo)_clipboard;
                        DirectoryInfo diDestinaton = new DirectoryInfo(pArgs.Node.Path.ToString());
                        // A folder cannot go into itself or a descendant, nor into its current
                        // parent. For example, with "C:\P\img" on the clipboard, both
                        // "C:\P\img\sub" and "C:\P" are refused.
                        if (!( diDestinaton.FullName.ToLower().StartsWith(di.FullName.ToLower())))
                        {
                            // The comparisons ignore case, so the same folder spelled in another
                            // case is still refused.
                            pasteEnabled = !(di.Parent.FullName.ToLower().Equals(diDestinaton.FullName.ToLower()));
                        }
                    }
                }
             }
             // The value becomes the Paste item's Enabled state.
             return pasteEnabled;
        }
        
        #region menu operations
        private void menuItemCopy_Click(object sender, EventArgs e)
        {
            _copyState = CopyState.Copy;
            // Stores the selected node's file or folder. No file is copied until Paste.
            CopySelectedNode();
        }

        private void menuItemCut_Click(object sender, EventArgs e)
        {
            _copyState = CopyState.Cut;
            // Nothing moves on disk until Paste. Cut only marks the stored item for moving.
            CopySelectedNode();
        }

        private void menuItemCreateFolder_Click(object sender, EventArgs e)
        {
            // The menu shows New Folder only for the root and folders, so the selected path here
            // is a folder.
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                FileNode aNode = (FileNode)selectedNode;
                string newFolder = "New Folder";
                string parentDirectory = aNode.Path.ToString();

                // Picks the first free default name: "New Folder", then "New Folder (2)", "New
                // Folder (3)", and so on. The number 1 is never used.
                if (Directory.Exists(Path.Combine( parentDirectory, newFolder)))
                {
                    // The loop starts from 1 and increments before testing, so "(2)" is the first
                    // number tried.
                    int free = 1;
                    do
                    {
                        free++;
                    }
                    while (Directory.Exists(Path.Combine(parentDirectory, newFolder + " ("+free.ToString()+")")));
                    newFolder += " (" + free.ToString() + ")";
                }

                // The input box starts with the free name computed above, and the user may change
                // it.
                string fldr = InputBox.Show("Create new folder", 
                    "Help Editor",
                    newFolder,
                    "Folder name:", 
                    InputBoxIcon.QuestionFolder);
                // A null or empty answer means the user cancelled, and no folder is created.
                if (fldr != null && fldr.Length > 0)
                {
                    try
                    {
                        // The folder is only created on disk. This handler adds no node to the
                        // tree.
                        Directory.CreateDirectory(Path.Combine(parentDirectory, fldr));
                    }
                    catch (Exception ex)
                    {
                        Utils.ShowErrorMessage(ex, "MultimediaExplorer.menuItemCreateFolder_Click");
                    }
                }
            }
        }

        private void menuItemOpenWith_Click(object sender, EventArgs e)
        {
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                FileNode aNode = (FileNode)selectedNode;
                if (aNode.ObjectType == eDiskObjectType.File)
                {
                    FileInfo fi = new FileInfo(aNode.Path.ToString());
                    // The file is checked on disk because the tree can be out of date.
                    if (fi.Exists)
                    {
                        OpenFileWith(fi);
                    }
                }
            }
        }

        private void menuItemOpenFolder_Click(object sender, EventArgs e)
        {
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                FileNode aNode = (FileNode)selectedNode;
                DirectoryInfo diContentFolder = null;
                if (aNode.ObjectType == eDiskObjectType.File)
                {
                    FileInfo fi = new FileInfo(aNode.Path.ToString());
                    if (fi.Exists)
                    {
                        // For a file, the folder that contains it is opened.
                        diContentFolder = fi.Directory;
                    }
                }
                else
                {
                    DirectoryInfo di = new DirectoryInfo(aNode.Path.ToString());
                    // For a folder, the parent folder is opened so the folder itself is shown in
                    // its location.
                    diContentFolder = di.Parent;
                }
                // The project root also works here: its parent folder is opened.
                if (diContentFolder != null && diContentFolder.Exists)
                {
                    // Mono's shell execute does not hand a folder on to the desktop: xdg-open does
                    if (Environment.OSVersion.Platform == PlatformID.Unix)
                        System.Diagnostics.Process.Start("xdg-open", "\"" + diContentFolder.FullName + "\"");
                    else
                        System.Diagnostics.Process.Start(diContentFolder.FullName);
                }
            }
        }

        private void menuItemOpen_Click(object sender, EventArgs e)
        {
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                FileNode aNode = (FileNode)selectedNode;
                if (aNode.ObjectType == eDiskObjectType.File)
                {
                    FileInfo fi = new FileInfo(aNode.Path.ToString());
                    if (fi.Exists)
                    {
                        // HTML files go to the host through OpenHtmlPage. Any other file opens in
                        // its external program.
                        if (IsHtmlFile(fi.Extension))
                        {
                            OpenHtmlFile(fi.FullName);
                        }
                        else
                        {
                            OpenFileWithAssociatedApplication(fi);
                        }
                    }
                }

            }
        }

        private void menuItemPreview_Click(object sender, EventArgs e)
        {
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                FileNode aNode = (FileNode)selectedNode;
                if (aNode.ObjectType == eDiskObjectType.File)
                {
                    // show file preview popup
                    FileInfo fi = new FileInfo(aNode.Path.ToString());
                    // Preview reopens the popup at the node and point saved by the last right
                    // click on a previewable file.
                    if (AllowPreviewFile(fi.Extension))
                    {
                        // perform popup
                        _mouseActionArgs.Node.Focus();
                        // Relies on _mouseActionArgs from the right click that opened this menu.
                        // The item is only visible for previewable files.
                        pcContextPopup.Popup(_mouseActionArgs.Node, _mouseActionArgs.Location);
                    }
                }
            }
        }

        private void menuItemPaste_Click(object sender, EventArgs e)
        {
            // Menu Paste rechecks the clipboard and the target, apart from the Enabled state set
            // when the menu opened.
            if (_clipboard != null)
            {
                Node selectedNode = ftvProjectFolder.SelectedNode;
                if (selectedNode != null)
                {
                    FileNode aNode = (FileNode)selectedNode;
                    // Only a folder can receive the paste. PasteFile and PasteFolder take the
                    // target folder node.
                    if (aNode.ObjectType == eDiskObjectType.Folder)
                    {
                        if (_clipboard.GetType().Name.Equals("FileInfo"))
                        {
                            // paste file
                            PasteFile(aNode);
                        }
                        else if (_clipboard.GetType().Name.Equals("DirectoryInfo"))
                        {
                            // paste folder
                            PasteFolder(aNode);
                        }
                    }
                }
            }
        }

        private void menuItemDelete_Click(object sender, EventArgs e)
        {
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                FileNode aNode = (FileNode)selectedNode;
                string path = aNode.Path.ToString();
                // The message names only the last part of the path.
                eTaskDialogResult result = Utils.ShowMessage(@"Are you sure you want to move " + Path.GetFileName(path) + " to the Recycle Bin?",
                                 eTaskDialogIcon.Question,
                                 "Help Editor", "Confirm File Delete",
                                 eTaskDialogButton.YesNo);

                if (result == eTaskDialogResult.Yes)
                {
                    // Folders are recycled without raising FileDeleted.
                    if (aNode.ObjectType == eDiskObjectType.Folder)
                    {
                        if (Directory.Exists(path))
                        {
                            try
                            {
                                // Errors such as access denied are reported and do not propagate.
                                FileOperation.MoveToRecycleBin(path);
                            }
                            catch (Exception ex)
                            {
                                Utils.ShowErrorMessage(ex, "MultimediaExplorer.menuItemDelete_Click");
                            }
                        }
                    }
                    else if (aNode.ObjectType == eDiskObjectType.File)
                    {
                        if (File.Exists(path))
                        {
                            try
                            {
                                FileOperation.MoveToRecycleBin(path);
                                // FileDeleted is raised only for files, and only after recycling
                                // succeeds.
                                if (FileDeleted != null)
                                {
                                    FileDeleted(path, new EventArgs());
                                }
                            }
                            catch (Exception ex)
                            {
                                Utils.ShowErrorMessage(ex, "MultimediaExplorer.menuItemDelete_Click");
                            }
                        }
                    }
                }
            }
        }

        private void menuItemRename_Click(object sender, EventArgs e)
        {
            try
            {
                // Exceptions from MoveTo or from the dialogs end up in this catch.
                ItemRename();
            }
            catch (Exception ex)
            {
                Utils.ShowErrorMessage(ex, "MultimediaExplorer.menuItemRename_Click");
            }
        }

        private void ItemRename()
        {
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                FileNode aNode = (FileNode)selectedNode;
                // The node type is read before the dialog, so the branch below follows the tree,
                // not the disk.
                bool isFolder = (aNode.ObjectType == eDiskObjectType.Folder);
                string path = String.Empty;
                string fileNameToRename = String.Empty;
                string newName = String.Empty;
                path = aNode.Path.ToString();
                // If the path is gone from disk, newName stays empty and the method ends without a
                // dialog.
                if (File.Exists(path) || Directory.Exists(path))
                {
                    fileNameToRename = Path.GetFileName(path);

                    newName = InputBox.Show("Rename " + fileNameToRename, 
                        "Help Editor",
                        fileNameToRename, 
                        "New name:", 
                        InputBoxIcon.QuestionFolder);
                }
                
                // A change that only alters letter case counts as no change and is ignored. An
                // empty or cancelled input also does nothing.
                if (newName != null && newName.Length > 0 && newName.ToLower() != fileNameToRename.ToLower())
                {
                    if (isFolder)
                    {
                        // The folder is renamed in place, and Parent gives the folder that holds
                        // it.
                        DirectoryInfo di = new DirectoryInfo(path);
                        string destName = Path.Combine(di.Parent.FullName, newName);
                        // An existing folder with the target name stops the rename with a message,
                        // and nothing is moved.
                        if (Directory.Exists(destName))
                        {
                            Utils.ShowMessage(@"Folder "+newName+" already exists!");
                            return;
                        }
                        di.MoveTo(destName);
                    }
                    else
                    {
                        string fileExtensionWarning = string.Empty;
                        eTaskDialogResult result =
                            eTaskDialogResult.None;
                        // Dropping the extension needs confirmation; answering No leaves the file
                        // unchanged.
                        if (Path.GetExtension(newName) == string.Empty)
                        {
                            fileExtensionWarning =
                            "If you delete a filename extension, the file may become unusable.\n\rAre you sure you want to delete it?";
                            result = Utils.ShowMessage(
                                            fileExtensionWarning,  eTaskDialogIcon.Question,
                                            "Help Editor",
                                            "Rename",
                                            eTaskDialogButton.YesNo);

                            if (result == eTaskDialogResult.No)
                                return;
                        }
                        FileInfo fi = new FileInfo(path);
                        string destName = Path.Combine(fi.DirectoryName, newName);
                        // A file with the target name blocks the rename. Nothing is overwritten.
                        if (File.Exists(destName))
                        {
                            Utils.ShowMessage(@"File " + newName + " already exists!");
                            return;
                        }
                        // File renames go through the link-update prompt. Folder renames above
                        // move directly, with no prompt and no event.
                        HandleFileMoved(fi, destName);
                    }
                }
            }
        }
        #endregion

        private void CopySelectedNode()
        {
            Node selectedNode = ftvProjectFolder.SelectedNode;
            if (selectedNode != null)
            {
                if (((FileNode)selectedNode).ObjectType == eDiskObjectType.File)
                {
                    // copy file
                    FileInfo fi = new FileInfo(selectedNode.Path.ToString());
                    // Only a FileInfo snapshot of the path is kept, and no file data is copied.
                    _clipboard = fi;
                }
                else if (((FileNode)selectedNode).ObjectType == eDiskObjectType.Folder)
                {
                    // copy directory
                    DirectoryInfo di = new DirectoryInfo(selectedNode.Path.ToString());
                    _clipboard = di;
                }
            }
        }

        /// <summary>
        /// The first free copy name, e.g. "a.png" becomes "Copy of a.png", then "Copy (2) of
        /// a.png", "Copy (3) of a.png", and so on.
        /// </summary>
        private string GetFreeFilename(string filename)
        {
            string filePath = Path.GetDirectoryName(filename);
            string fileName = Path.GetFileName(filename);
            string newFileName = string.Empty;
            // The first candidate has no number. Numbering begins at 2 if that name is taken.
            int free = 1;
            newFileName = Path.Combine(filePath, "Copy of " + fileName);
            // Only files are checked. A folder with the same name does not make the name count as
            // taken.
            if (File.Exists(newFileName))
            {
                do
                {
                    free++;
                    newFileName = Path.Combine(filePath, "Copy (" + free.ToString() + ") of " + fileName);
                }
                while (File.Exists(newFileName));
            }
            // Returns a full path in the same folder as the input.
            return newFileName;
        }

        /// <summary>
        /// Same naming as GetFreeFilename, checked against existing folders.
        /// </summary>
        private string GetFreeFolderName(string path)
        {
            string filePath = Path.GetDirectoryName(path);
            string fileName = Path.GetFileName(path);
            string newFolderName = string.Empty;
            // The counter starts at 1, so the first numbered candidate is "Copy (2) of" followed
            // by the name.
            int free = 1;
            newFolderName = Path.Combine(filePath, "Copy of " + fileName);
            // Only folders are checked here. A file with the same name does not make the name
            // count as taken.
            if (Directory.Exists(newFolderName))
            {
                do
                {
                    free++;
                    newFolderName = Path.Combine(filePath, "Copy (" + free.ToString() + ") of " + fileName);
                }
                while (Directory.Exists(newFolderName));
            }
            return newFolderName;
        }

        private void PasteFile(FileNode node)
        {
            try
            {
                // The name check in menuItemPaste_Click makes this cast match.
                FileInfo sourceFile = (FileInfo)_clipboard;
                // The target keeps the source file's name, placed inside the chosen folder.
                string fileToPasteName = Path.Combine(node.Path.ToString(), sourceFile.Name);
                if (File.Exists(fileToPasteName))
                {
                    // we need to ask if paste is going to overwrite file if source != destination path
                    if (fileToPasteName.ToLower().Equals(sourceFile.FullName.ToLower()))
                    {
                        if (_copyState == CopyState.Cut)
                            return;
                        else
                            fileToPasteName = GetFreeFilename(fileToPasteName);
                    }
                    else
                    {
                        eTaskDialogResult result = Utils.ShowMessage(@"This folder already contains " + Path.GetFileName(fileToPasteName) + ".\n\rReplace the existing file?",
                                          eTaskDialogIcon.Question,
                                          "Help Editor", "Confirm File Replacement",
                                          eTaskDialogButton.YesNo);

                        // No leaves both files untouched. Yes goes on to recycle the existing
                        // target.
                        if (result == eTaskDialogResult.No)
                        {
                            return;
                        }
                    }
                    // An existing target goes to the Recycle Bin before the copy or move, so the
                    // user can still restore it.
                    FileOperation.MoveToRecycleBin(fileToPasteName);
                }

                if (_copyState == CopyState.Copy)
                {
                    // Overwrite is allowed because any existing target was already recycled.
                    sourceFile.CopyTo(fileToPasteName, true);
                }
                else if (_copyState == CopyState.Cut)
                {
                    // A cut moves the file through the link-update prompt, and that prompt's
                    // Cancel leaves the file in place.
                    HandleFileMoved(sourceFile, fileToPasteName);
                }
            }
            catch (Exception ex)
            {
                Utils.ShowErrorMessage(ex, "MultimediaExplorer.PasteFile");
            }
        }

        private void PasteFolder(FileNode node)
        {
            try
            {
                // The name check in menuItemPaste_Click makes this cast match.
                DirectoryInfo sourceDir = (DirectoryInfo)_clipboard;
                string folderToPasteName = Path.Combine(node.Path.ToString(), sourceDir.Name);
                if (Directory.Exists(folderToPasteName))
                {
                    // we need to ask if paste is going to overwrite file if source != destination path
                    if (folderToPasteName.ToLower().Equals(sourceDir.FullName.ToLower()))
                    {
                        if (_copyState == CopyState.Cut)
                            return;
                        else
                            folderToPasteName = GetFreeFolderName(folderToPasteName);
                    }
                    else
                    {
                        eTaskDialogResult result = Utils.ShowMessage(@"This folder already contains " + Path.GetFileName(folderToPasteName) + ".\n\rReplace the existing folder?",
                                          eTaskDialogIcon.Question,
                                          "Help Editor", "Confirm Folder Replacement",
                                          eTaskDialogButton.YesNo);

                        if (result == eTaskDialogResult.No)
                        {
                            return;
                        }

                    }
                    // An existing target goes to the Recycle Bin before the copy or move, so the
                    // user can still restore it.
                    FileOperation.MoveToRecycleBin(folderToPasteName);
                }

                if (_copyState == CopyState.Copy)
                {
                    // The copy goes to the name chosen above, a free "Copy of" name when the
                    // source and target are the same folder.
                    DirectoryInfo dest = new DirectoryInfo(folderToPasteName);
                    Utils.CopyDirectory(sourceDir, dest, true);
                }
                else if (_copyState == CopyState.Cut)
                {
                    // Folder moves do not go through HandleFileMoved, so no link-update prompt or
                    // FileMoved event is raised.
                    sourceDir.MoveTo(folderToPasteName);
                }
            }
            catch (Exception ex)
            {
                Utils.ShowErrorMessage(ex, "MultimediaExplorer.PasteFolder");
            }
        }

        private void ftvProjectFolder_KeyUp(FlexibleTreeView pTreeview, KeyEventArgsEx pArgs)
        {
            // Only the before-action phase is handled, so the tree's own key action is skipped for
            // every key.
            if (pArgs.IsBeforeAction)
            {
                // Every key is marked handled before the tree's own action. Only F2 does anything
                // here, starting a rename.
                pArgs.Handled = true;
                if (pArgs.KeyData == Keys.F2)
                {
                    // F2 with nothing selected does nothing.
                    if (pTreeview.SelectedNode != null)
                    {
                        try
                        {
                            ItemRename();
                        }
                        catch (Exception ex)
                        {
                            Utils.ShowErrorMessage(ex, "MultimediaExplorer.ftvProjectFolder_KeyUp");
                        }
                    }
                }
            }
        }
        #endregion

        #region DragDrop
        private void ftvProjectFolder_DragOver(object sender, DragEventArgs e)
        {
            FileNode dest = (FileNode) ftvProjectFolder.DragDropState.TargetNode;
            // With no target node, the effect is left as the tree set it.
            if (dest == null) return;
            // Drops are only accepted inside a folder node. Dropping on a file, or above or below
            // a node, shows no effect.
            if (dest.ObjectType != eDiskObjectType.Folder)
                e.Effect = DragDropEffects.None;
            // The two checks are independent, and either one alone blocks the drop.
            if (ftvProjectFolder.DragDropState.Position != eDropPosition.Inside)
                e.Effect = DragDropEffects.None;
        }

        private void ftvProjectFolder_DragDrop(object sender, DragEventArgs e)
        {
            try
            {
                eTaskDialogResult result = eTaskDialogResult.None;
                FlexibleTreeView treeView = (FlexibleTreeView)sender;
                // Data from outside the tree, such as files dragged from the desktop, has no
                // DragDropContent and is ignored.
                DragDropContent contents = e.Data.GetData(typeof(DragDropContent)) as DragDropContent;
                if (contents != null)
                {
                    // Only drags from this tree are handled, and the tree is identified by its
                    // control name.
                    if (contents.Treeview.Name == "ftvProjectFolder")
                    {
                        // These checks repeat the DragStarting rules at drop time: a single file
                        // only.
                        if (contents.Nodes.Count != 1)
                        {
                            return;
                        }
                        FileNode fileNode = (FileNode)contents.Nodes[0];
                        if (fileNode.ObjectType != eDiskObjectType.File)
                            return;
                        FileInfo sourceFile = new FileInfo(fileNode.Path.ToString());
                        FileNode destNode = (FileNode)treeView.DragDropState.TargetNode;

                        // A drop onto a file is ignored, matching the DragOver checks.
                        if (destNode.ObjectType != eDiskObjectType.Folder)
                            return;
                        // The file keeps its name inside the target folder.
                        string fileToPasteName = Path.Combine(destNode.Path.ToString(), sourceFile.Name);
                        // Dropping a file onto its own folder leaves it where it is.
                        if (fileToPasteName.ToLower().Equals(sourceFile.FullName.ToLower()))
                            return;
                        if (File.Exists(fileToPasteName))
                        {
                            result = Utils.ShowMessage(@"This folder already contains " + Path.GetFileName(fileToPasteName) + ".\n\rReplace the existing file?",
                                              eTaskDialogIcon.Question,
                                              "Help Editor", "Confirm File Replacement",
                                              eTaskDialogButton.YesNo);

                            if (result == eTaskDialogResult.No)
                            {
                                return;
                            }
                            // The replaced file goes to the Recycle Bin before the move.
                            FileOperation.MoveToRecycleBin(fileToPasteName);
                        }
                        // The drop moves the file even though DropAction is set to Copy in
                        // InitializeComponent.
                        HandleFileMoved(sourceFile, fileToPasteName);
                    }
                }

            }
            catch (Exception ex)
            {
                Utils.ShowErrorMessage(ex, "MultimediaExplorer.ftvProjectFolder_DragDrop");
            }
        }

        /// <summary>
        /// Cancel leaves the file where it is. Yes moves it and raises FileMoved, and No moves it
        /// without raising the event.
        /// </summary>
        private void HandleFileMoved(FileInfo fi, string newFileFullName)
        {
            // The dialog offers Yes, No and Cancel, and only Yes leads to the FileMoved event.
            string message = "This change may result in links no longer working properly.\n\rDo you want to update all pages containing links to this file?";
            eTaskDialogResult result = Utils.ShowMessage(message,
                        eTaskDialogIcon.Question,
                        "Help Editor", "Rename",
                        eTaskDialogButton.CustomYesNoCancel);

            // Cancel returns before anything changes on disk.
            if (result == eTaskDialogResult.Cancel)
            {
                return;
            }
            if (result == eTaskDialogResult.Yes)
            {
                // let event handler update documents containing links to old file name
                _oldFileName = fi.FullName;
                // Both fields are set before the move so the FileMoved handler can read them.
                _newFileName = newFileFullName;
                // MoveTo errors are not caught here. Each caller wraps this call in its own try
                // block.
                fi.MoveTo(newFileFullName);
                if (FileMoved != null)
                {
                    FileMoved(this, new EventArgs());
                }
            }
            else if (result == eTaskDialogResult.No)
            {
                // No moves the file without touching the stored names or raising any event.
                fi.MoveTo(newFileFullName);
            }
        }

        private void ftvProjectFolder_IsGroupNodes(FlexibleTreeView pTreeview, GroupNodeEventArgs pArgs)
        {
            // here we need to determine if node1 and node2 are nodes that must be shown as group nodes 
            // (normally when grouping is enabled) or not
            pArgs.IsNode1Group = ((FileNode)pArgs.Node1).ObjectType == eDiskObjectType.Folder;
            pArgs.IsNode2Group = ((FileNode)pArgs.Node2).ObjectType == eDiskObjectType.Folder;
        }

        #endregion

        #region Others
        private void OpenFileWithAssociatedApplication(FileInfo fi)
        {
            // A file missing on disk is skipped silently.
            if (fi.Exists)
            {
                // Start a new process and open the file.
                ProcessStartInfo psi = new ProcessStartInfo
                                           {
                                               FileName = fi.FullName,
                                               ErrorDialog = true,
                                               UseShellExecute = true
                                           };
                // Mono's shell execute does not hand a document on to the desktop: xdg-open does
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                {
                    psi.Arguments = "\"" + fi.FullName + "\"";
                    psi.FileName = "xdg-open";
                }
                try
                {
                    // A failed start is swallowed. ErrorDialog asks the shell to show its own
                    // message where it supports one.
                    System.Diagnostics.Process.Start(psi);
                }
                catch
                {
                }
            }
        }

        private void OpenFileWith(FileInfo fi)
        {
            // A missing file is skipped silently.
            if (fi.Exists)
            {
                try
                {
                    // Opens the Windows "Open with" dialog for the file.
                    System.Diagnostics.Process.Start("rundll32.exe", "shell32.dll,OpenAs_RunDLL " + fi.FullName);
                }
                catch (Exception ex)
                {
                    // Start failures are reported in a message box.
                    Utils.ShowErrorMessage(ex, "OpenFileWith");
                }
            }
        }
        #endregion

        #region Context Options
        /// <summary>
        /// Returns true only when a key for the extension exists under HKEY_CLASSES_ROOT and can be
        /// opened for reading.
        /// </summary>
        public static bool DoesExtensionExist(ref string ext)
        {
            // ExecuteKey is enough to open and read the key.
            const RegistryRights rights = RegistryRights.ExecuteKey;

            //Look up system-wide association
            RegistryKey rkHKCR = Registry.ClassesRoot;

            try
            {
                // OpenSubKey returns null when the key is missing. Exceptions such as a denied
                // access also give false.
                RegistryKey rkChkIfExists = rkHKCR.OpenSubKey(ext, RegistryKeyPermissionCheck.ReadSubTree, rights);
                if (rkChkIfExists == null)
                    return false;
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// This is a two-step lookup. The extension's default value names a class, and that class's
        /// shell\open\command is returned whole. If either value is missing, the result is an empty
        /// string.
        /// </summary>
        public static string AssociatedApplication(string extension)
        {
            // An empty result means no open command was found, and ShowContextMenu then disables
            // Open.
            string appPath = string.Empty;
            string extKeys = string.Format("HKEY_CLASSES_ROOT\\{0}", extension);
            // Registry.GetValue returns null when the key does not exist, and "as string" also
            // gives null for non-string values. Both count as no association.
            string exeKey = Registry.GetValue(extKeys, string.Empty, string.Empty) as string;
            if (!string.IsNullOrEmpty(exeKey))
            {
                // For example, if ".abc" has the default value "abcfile", this reads the default
                // value of HKEY_CLASSES_ROOT\abcfile\shell\open\command.
                string exeCmdKey = string.Format("HKEY_CLASSES_ROOT\\{0}\\shell\\open\\command", exeKey);
                string cmdString = Registry.GetValue(exeCmdKey, string.Empty, string.Empty) as string;
                if (!string.IsNullOrEmpty(cmdString))
                {
                    appPath = cmdString;
                }
            }
            // A Unix desktop has no HKEY_CLASSES_ROOT: there xdg-open finds the program for the file type
            if (appPath.Length == 0 && Environment.OSVersion.Platform == PlatformID.Unix)
                appPath = "xdg-open \"%1\"";
            // Returns the whole command line as stored, placeholders included, not just the
            // program path.
            return appPath;
        }

        #endregion

        #region Desing Time Functionality

        protected override void Dispose(bool disposing)
        {
            // Only the designer container is disposed here. The context menu was created with it.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Created in InitializeComponent and owns the context menu.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Designer setup. It adds four columns named Name, Type, Size and ModifyDate, the names
        /// the layout methods look up, with Type and Size hidden by default. It binds node controls
        /// to columns by ColumnId, connects the tree events to the handlers in this class, and adds
        /// the menu items in the order that ContextMenuItems indexes.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            ARMSoft.FlexibleTreeView.Column.TreeColumn treeColumn1 = new ARMSoft.FlexibleTreeView.Column.TreeColumn();
            ARMSoft.FlexibleTreeView.Column.TreeColumn treeColumnType = new ARMSoft.FlexibleTreeView.Column.TreeColumn();
            ARMSoft.FlexibleTreeView.Column.TreeColumn treeColumnSize = new ARMSoft.FlexibleTreeView.Column.TreeColumn();
            ARMSoft.FlexibleTreeView.Column.TreeColumn treeColumnDate = new ARMSoft.FlexibleTreeView.Column.TreeColumn();
            this.ncDescription = new ARMSoft.FlexibleTreeView.NodeControls.NodeTextBox();
            this.ncFileIcon = new ARMSoft.FlexibleTreeView.NodeControls.NodeImage();
            this.ncFileSize = new ARMSoft.FlexibleTreeView.NodeControls.NodeNumeric();
            this.ncFileChangeDateTime = new ARMSoft.FlexibleTreeView.NodeControls.NodeDateTime();
            this.ncFileInfo = new ARMSoft.FlexibleTreeView.NodeControls.NodeExpandablePanel();
            this.pcContextPopup = new ARMSoft.FlexibleTreeView.NodeControls.NodePopupContainer();
            this.contextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemCreateFolder = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemOpen = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemOpenWith = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemOpenFolder = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPreview = new System.Windows.Forms.ToolStripMenuItem();
            this.menuSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemCut = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.menuSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemRename = new System.Windows.Forms.ToolStripMenuItem();
            this.ncFilename = new ARMSoft.FlexibleTreeView.NodeControls.NodeTextBox();
            this.panel1.SuspendLayout();
            this.contextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // ftvProjectFolder
            // 
            this.ftvProjectFolder.Background.Color.Bottom = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(241)))), ((int)(((byte)(221)))));
            this.ftvProjectFolder.Background.Color.Top = System.Drawing.Color.White;
            this.ftvProjectFolder.Background.Watermark.Opacity = 50;
            treeColumn1.Dragable = false;
            treeColumn1.Id = 0;
            treeColumn1.Name = "Name";
            treeColumn1.Style.NodesBackgroundColor.Bottom = System.Drawing.Color.FromArgb(((int)(((byte)(221)))), ((int)(((byte)(217)))), ((int)(((byte)(195)))));
            treeColumn1.Text = "Name";
            treeColumn1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            treeColumn1.Width = 170;
            treeColumnType.Id = 1;
            treeColumnType.Name = "Type";
            treeColumnType.Text = "Type";
            treeColumnType.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            treeColumnType.Visible = false;
            treeColumnType.Width = 80;
            treeColumnSize.Id = 2;
            treeColumnSize.Name = "Size";
            treeColumnSize.Text = "Size";
            treeColumnSize.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            treeColumnSize.Visible = false;
            treeColumnSize.Width = 80;
            treeColumnDate.Id = 3;
            treeColumnDate.Name = "ModifyDate";
            treeColumnDate.Text = "Date Modified";
            treeColumnDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            treeColumnDate.Width = 120;
            this.ftvProjectFolder.Columns.Add(treeColumn1);
            this.ftvProjectFolder.Columns.Add(treeColumnType);
            this.ftvProjectFolder.Columns.Add(treeColumnSize);
            this.ftvProjectFolder.Columns.Add(treeColumnDate);
            this.ftvProjectFolder.DragDropOptions.AllowDrag = true;
            this.ftvProjectFolder.DragDropOptions.AllowDrop = true;
            this.ftvProjectFolder.DragDropOptions.DropAction = ARMSoft.FlexibleTreeView.eDropAction.Copy;
            this.ftvProjectFolder.NodeControls.Add(this.ncFileIcon);
            this.ftvProjectFolder.NodeControls.Add(this.ncFileInfo);
            this.ftvProjectFolder.NodeControls.Add(this.ncDescription);
            this.ftvProjectFolder.NodeControls.Add(this.ncFileSize);
            this.ftvProjectFolder.NodeControls.Add(this.ncFileChangeDateTime);
            this.ftvProjectFolder.NodeControls.Add(this.pcContextPopup);
            this.ftvProjectFolder.NodeControls.Add(this.ncFilename);
            this.ftvProjectFolder.Options.Appearance.GrayscaleWhenDisabled = true;
            this.ftvProjectFolder.Options.Column.ShowVertLines = true;
            this.ftvProjectFolder.Options.Node.AutoCollapseMode = ARMSoft.FlexibleTreeView.eNodeExpansionMode.Both;
            this.ftvProjectFolder.Options.Node.AutoExpandMode = ARMSoft.FlexibleTreeView.eNodeExpansionMode.Both;
            this.ftvProjectFolder.Options.Node.AutoNodeHeight = true;
            this.ftvProjectFolder.Options.Selection.HoverStyle = ARMSoft.FlexibleTreeView.eHoverStyle.Background;
            this.ftvProjectFolder.Options.Selection.SelectionMode = ARMSoft.FlexibleTreeView.eNodeSelectionMode.Multiple;
            this.ftvProjectFolder.Options.Sorting.GroupsAlwaysOnTop = true;
            this.ftvProjectFolder.Options.Sorting.NodePostCompareAudit = true;
            this.ftvProjectFolder.PreferredNodeHeight = 15;
            this.ftvProjectFolder.Size = new System.Drawing.Size(373, 228);
            this.ftvProjectFolder.Theme = ARMSoft.FlexibleTreeView.Themes.eVisualTheme.Office2007;
            this.ftvProjectFolder.MouseDown += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.MouseActionArgs>(this.tvSampleContent_MouseDown);
            this.ftvProjectFolder.MouseDoubleClick += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.MouseActionArgs>(this.tvSampleContent_MouseDoubleClick);
            this.ftvProjectFolder.KeyUp += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.KeyEventArgsEx>(this.ftvProjectFolder_KeyUp);
            this.ftvProjectFolder.NodePostCompareAudit += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.NodeCompareEventArgs>(this.tvSampleContent_NodePostCompareAudit);
            this.ftvProjectFolder.DragStarting += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.DragStartingEventArgsEx>(this.tvSampleContent_DragStarting);
            this.ftvProjectFolder.NodeControlValueGet += new ARMSoft.FlexibleTreeView.NodeControlValueGetEventHandler(this.tvSampleContent_NodeControlValueGet);
            this.ftvProjectFolder.NodeControlFormatValue += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.FormatValueEventArgs>(this.tvSampleContent_FormatNodeControlValue);
            this.ftvProjectFolder.MeasureNodeControlCustomArea += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.MeasureObjectEventArgs>(this.tvSampleContent_MeasureNodeControlCustomArea);
            this.ftvProjectFolder.PaintNodeControlCustomArea += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.NodeControlDrawEventArgs>(this.tvSampleContent_PaintNodeControlCustomArea);
            this.ftvProjectFolder.IsGroupNodes += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.GroupNodeEventArgs>(this.ftvProjectFolder_IsGroupNodes);
            this.ftvProjectFolder.NodeControlPopupShowing += new ARMSoft.FlexibleTreeView.TreeEventHandler<ARMSoft.FlexibleTreeView.PopupShowingEventArgs>(this.tvSampleContent_NodeControlPopupShowing);
            this.ftvProjectFolder.DragDrop += new System.Windows.Forms.DragEventHandler(this.ftvProjectFolder_DragDrop);
            this.ftvProjectFolder.DragOver += new System.Windows.Forms.DragEventHandler(this.ftvProjectFolder_DragOver);
            // 
            // panOptions
            // 
            this.panOptions.CustomColors.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(39)))), ((int)(((byte)(65)))), ((int)(((byte)(118)))));
            this.panOptions.CustomColors.CaptionCloseIcon = System.Drawing.SystemColors.ControlText;
            this.panOptions.CustomColors.CaptionExpandIcon = System.Drawing.SystemColors.ControlText;
            this.panOptions.CustomColors.CaptionGradientBegin = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.panOptions.CustomColors.CaptionGradientEnd = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(164)))), ((int)(((byte)(224)))));
            this.panOptions.CustomColors.CaptionGradientMiddle = System.Drawing.Color.FromArgb(((int)(((byte)(203)))), ((int)(((byte)(225)))), ((int)(((byte)(252)))));
            this.panOptions.CustomColors.CaptionSelectedGradientBegin = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(222)))));
            this.panOptions.CustomColors.CaptionSelectedGradientEnd = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(203)))), ((int)(((byte)(136)))));
            this.panOptions.CustomColors.CaptionText = System.Drawing.SystemColors.ControlText;
            this.panOptions.CustomColors.CollapsedCaptionText = System.Drawing.SystemColors.ControlText;
            this.panOptions.CustomColors.ContentGradientBegin = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
            this.panOptions.CustomColors.ContentGradientEnd = System.Drawing.Color.FromArgb(((int)(((byte)(196)))), ((int)(((byte)(218)))), ((int)(((byte)(250)))));
            this.panOptions.CustomColors.InnerBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.panOptions.Size = new System.Drawing.Size(373, 81);
            // 
            // panel1
            // 
            this.panel1.Size = new System.Drawing.Size(373, 228);
            // 
            // ncDescription
            // 
            this.ncDescription.ColumnId = 1;
            this.ncDescription.DataFieldName = "Description";
            this.ncDescription.DisplayFormat.Enabled = true;
            // 
            // ncFileIcon
            // 
            this.ncFileIcon.ColumnId = 0;
            this.ncFileIcon.Padding = new System.Windows.Forms.Padding(6, 3, 0, 3);
            this.ncFileIcon.VirtualMode = true;
            // 
            // ncFileSize
            // 
            this.ncFileSize.ColumnId = 2;
            this.ncFileSize.ContentAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.ncFileSize.DataFieldName = "Size";
            this.ncFileSize.DisplayFormat.Enabled = true;
            this.ncFileSize.FillFreeSpace = true;
            this.ncFileSize.Style.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            // 
            // ncFileChangeDateTime
            // 
            this.ncFileChangeDateTime.ColumnId = 3;
            this.ncFileChangeDateTime.DataFieldName = "ChangeDate";
            this.ncFileChangeDateTime.DisplayFormat.Enabled = true;
            this.ncFileChangeDateTime.ShowTime = true;
            // 
            // ncFileInfo
            // 
            this.ncFileInfo.ColumnId = 0;
            this.ncFileInfo.ExpandedTitleStyle.Bold = true;
            // 
            // pcContextPopup
            // 
            this.pcContextPopup.AutoFocus = false;
            this.pcContextPopup.DataFieldName = "ContextPopup";
            this.pcContextPopup.ShowBorder = true;
            this.pcContextPopup.Visible = false;
            // 
            // contextMenu
            // 
            this.contextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemCreateFolder,
            this.menuItemOpen,
            this.menuItemOpenWith,
            this.menuItemOpenFolder,
            this.menuItemPreview,
            this.menuSeparator1,
            this.menuItemCut,
            this.menuItemCopy,
            this.menuItemPaste,
            this.menuSeparator2,
            this.menuItemDelete,
            this.menuItemRename});
            this.contextMenu.Name = "contextMenu";
            this.contextMenu.Size = new System.Drawing.Size(184, 258);
            // 
            // menuItemCreateFolder
            // 
            this.menuItemCreateFolder.Name = "menuItemCreateFolder";
            this.menuItemCreateFolder.Size = new System.Drawing.Size(183, 22);
            this.menuItemCreateFolder.Text = "New &Folder";
            this.menuItemCreateFolder.Click += new System.EventHandler(this.menuItemCreateFolder_Click);
            // 
            // menuItemOpen
            // 
            this.menuItemOpen.Name = "menuItemOpen";
            this.menuItemOpen.Size = new System.Drawing.Size(183, 22);
            this.menuItemOpen.Text = "&Open";
            this.menuItemOpen.Click += new System.EventHandler(this.menuItemOpen_Click);
            // 
            // menuItemOpenWith
            // 
            this.menuItemOpenWith.Name = "menuItemOpenWith";
            this.menuItemOpenWith.Size = new System.Drawing.Size(183, 22);
            this.menuItemOpenWith.Text = "Open &with...";
            this.menuItemOpenWith.Click += new System.EventHandler(this.menuItemOpenWith_Click);
            // 
            // menuItemOpenFolder
            // 
            this.menuItemOpenFolder.Name = "menuItemOpenFolder";
            this.menuItemOpenFolder.Size = new System.Drawing.Size(183, 22);
            this.menuItemOpenFolder.Text = "Open folder &location";
            this.menuItemOpenFolder.Click += new System.EventHandler(this.menuItemOpenFolder_Click);
            // 
            // menuItemPreview
            // 
            this.menuItemPreview.Name = "menuItemPreview";
            this.menuItemPreview.Size = new System.Drawing.Size(183, 22);
            this.menuItemPreview.Text = "Pre&view";
            this.menuItemPreview.Click += new System.EventHandler(this.menuItemPreview_Click);
            // 
            // menuSeparator1
            // 
            this.menuSeparator1.Name = "menuSeparator1";
            this.menuSeparator1.Size = new System.Drawing.Size(180, 6);
            // 
            // menuItemCut
            // 
            this.menuItemCut.Name = "menuItemCut";
            this.menuItemCut.Size = new System.Drawing.Size(183, 22);
            this.menuItemCut.Text = "Cu&t";
            this.menuItemCut.Click += new System.EventHandler(this.menuItemCut_Click);
            // 
            // menuItemCopy
            // 
            this.menuItemCopy.Name = "menuItemCopy";
            this.menuItemCopy.Size = new System.Drawing.Size(183, 22);
            this.menuItemCopy.Text = "&Copy";
            this.menuItemCopy.Click += new System.EventHandler(this.menuItemCopy_Click);
            // 
            // menuItemPaste
            // 
            this.menuItemPaste.Name = "menuItemPaste";
            this.menuItemPaste.Size = new System.Drawing.Size(183, 22);
            this.menuItemPaste.Text = "&Paste";
            this.menuItemPaste.Click += new System.EventHandler(this.menuItemPaste_Click);
            // 
            // menuSeparator2
            // 
            this.menuSeparator2.Name = "menuSeparator2";
            this.menuSeparator2.Size = new System.Drawing.Size(180, 6);
            // 
            // menuItemDelete
            // 
            this.menuItemDelete.Name = "menuItemDelete";
            this.menuItemDelete.Size = new System.Drawing.Size(183, 22);
            this.menuItemDelete.Text = "&Delete";
            this.menuItemDelete.Click += new System.EventHandler(this.menuItemDelete_Click);
            // 
            // menuItemRename
            // 
            this.menuItemRename.Name = "menuItemRename";
            this.menuItemRename.Size = new System.Drawing.Size(183, 22);
            this.menuItemRename.Text = "&Rename";
            this.menuItemRename.Click += new System.EventHandler(this.menuItemRename_Click);
            // 
            // ncFilename
            // 
            this.ncFilename.ColumnId = 0;
            this.ncFilename.Editable = true;
            this.ncFilename.EditStartMode = ARMSoft.FlexibleTreeView.NodeControls.eEditStartMode.Default;
            this.ncFilename.MinEditorWidth = 60;
            this.ncFilename.Visibility = ARMSoft.FlexibleTreeView.eObjectVisibility.StandardBoolean;
            this.ncFilename.Visible = false;
            // 
            // MultimediaExplorerControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.Name = "MultimediaExplorerControl";
            this.Size = new System.Drawing.Size(373, 309);
            this.Controls.SetChildIndex(this.panOptions, 0);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.panel1.ResumeLayout(false);
            this.contextMenu.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
