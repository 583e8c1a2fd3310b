// Stand-in for ARMSoft.FlexibleTreeView: the tree/list control, written from what
// HtmlHelpContentTree, MultimediaExplorer and CaptureViewerControl call. It draws plainly:
// rows with columns, indentation, plus/minus, check boxes, node controls, hosted controls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView.Column;
using ARMSoft.FlexibleTreeView.Data;
using ARMSoft.FlexibleTreeView.Data.Nodes;
using ARMSoft.FlexibleTreeView.NodeControls;
using ARMSoft.FlexibleTreeView.Nodes;
using ARMSoft.FlexibleTreeView.Themes;

namespace ARMSoft.FlexibleTreeView
{
	public class FlexibleTreeView : Control
	{
		internal const int Indent = 16;
		private const int HeaderHeight = 20;

		private readonly Node _root;
		private readonly List<Node> _selection = new List<Node>();
		private Node _focused, _hot;
		private int _updateCount;
		private bool _layoutDirty = true;
		private readonly List<Row> _rows = new List<Row>();
		private readonly Dictionary<Node, int> _rowOf = new Dictionary<Node, int>();
		private List<ColumnBox> _cols = new List<ColumnBox>();
		private int _contentHeight, _scrollY;
		private readonly VScrollBar _vscroll;
		private TreeColumn _sortColumn;
		private bool _liveSort;
		private readonly Dictionary<Node, Size> _customSizes = new Dictionary<Node, Size>();
		private readonly HashSet<Control> _hosted = new HashSet<Control>();
		private Font _boldFont;
		private Node _dragCandidate;
		private Point _mouseDownAt;
		private DragDropEffects _lastDropEffect;
		private TextBox _editor;
		private Node _editNode;
		private NodeTextBox _editControl;
		private ToolStripDropDown _popup;
		private ToolStripControlHost _popupHost;

		private sealed class Row { public Node Node; public int Top, Height, Level; }
		private sealed class ColumnBox { public TreeColumn Column; public int Id, X, Width; }
		internal enum PartKind { None, PlusMinus, Check, Glyph, Content }
		internal sealed class Part { public PartKind Kind; public Rectangle Bounds; public NodeControl Control; }

		public FlexibleTreeView()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer
				| ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.StandardDoubleClick, true);
			_root = new Node();
			_root._ownerTree = this;
			_root.SetExpandedSilently(true);
			Columns = new TreeColumnCollection(this);
			NodeControls = new NodeControlCollection(this);
			DataBinding = new DataBinding(this);
			Options = new TreeOptions(this);
			DragDropOptions = new DragDropOptions(this);
			DragDropState = new DragDropState();
			StateImages = new StateImageSet();
			Colors = new TreeColors();
			Background = new TreeBackground();
			BackColor = SystemColors.Window;
			TabStop = true;
			_vscroll = new VScrollBar { Dock = DockStyle.Right, Visible = false, SmallChange = 18 };
			_vscroll.ValueChanged += delegate { _scrollY = _vscroll.Value; PlaceHostedControls(); Invalidate(); };
			Controls.Add(_vscroll);
		}

		#region Public members
		public Node Root { get { return _root; } }
		public NodeCollection Nodes { get { return _root.Nodes; } }
		public TreeColumnCollection Columns { get; private set; }
		public NodeControlCollection NodeControls { get; private set; }
		public DataBinding DataBinding { get; private set; }
		public TreeOptions Options { get; private set; }
		public DragDropOptions DragDropOptions { get; private set; }
		public DragDropState DragDropState { get; private set; }
		public StateImageSet StateImages { get; private set; }
		public TreeColors Colors { get; private set; }
		public TreeBackground Background { get; private set; }
		public eVisualTheme Theme { get; set; }
		private int _preferredNodeHeight;
		/// <summary>Base row height; 0 (default) follows the font.</summary>
		public int PreferredNodeHeight { get { return _preferredNodeHeight; } set { _preferredNodeHeight = value; OnNodesChanged(); } }

		/// <summary>The focused selected node (get); setting selects only that node (null clears).</summary>
		public Node SelectedNode
		{
			get
			{
				if (_focused != null && _selection.Contains(_focused)) return _focused;
				return _selection.Count > 0 ? _selection[0] : null;
			}
			set { if (value == null) ClearSelection(true); else SelectNodeCore(value, true); }
		}

		public int SelectedNodesCount { get { return _selection.Count; } }
		public List<Node> SelectedNodesList { get { return new List<Node>(_selection); } }

		public void BeginUpdate() { _updateCount++; }

		public void EndUpdate()
		{
			if (_updateCount > 0) _updateCount--;
			if (_updateCount == 0) OnNodesChanged();
		}

		/// <summary>Removes all nodes (bound objects stay in the data source).</summary>
		public void Clear()
		{
			_root.Nodes.Clear();
			_selection.Clear();
			_focused = null;
			_hot = null;
			OnNodesChanged();
		}

		/// <summary>Sorts again by the sorted column (with grouping and audit).</summary>
		public void ReSort()
		{
			if (_sortColumn != null && _sortColumn.SortOrder != SortOrder.None) SortAll();
		}

		/// <summary>Stops re-sorting after data binding refreshes; the current order stays.</summary>
		public void FreezeSortResult() { _liveSort = false; }

		/// <summary>Clears the selection; pClearFocus also forgets the focused node.</summary>
		public void ClearSelection(bool pClearFocus)
		{
			_selection.Clear();
			if (pClearFocus) SetFocused(null);
			OnNodesChanged();
		}

		public ColorGradient GetColorGradient(eColorGradient pKind)
		{
			switch (pKind)
			{
				case eColorGradient.Selected: return new ColorGradient(SystemColors.Highlight, SystemColors.Highlight);
				case eColorGradient.SelectedNoFocus: return new ColorGradient(Color.FromArgb(210, 210, 210), Color.FromArgb(210, 210, 210));
				case eColorGradient.Hot: return new ColorGradient(Color.FromArgb(60, SystemColors.Highlight), Color.FromArgb(60, SystemColors.Highlight));
				case eColorGradient.HotNoFocus: return new ColorGradient(Color.FromArgb(40, Color.Gray), Color.FromArgb(40, Color.Gray));
				default:
					Color top = Background.Color.Top.IsEmpty ? BackColor : Background.Color.Top;
					Color bottom = Background.Color.Bottom.IsEmpty ? top : Background.Color.Bottom;
					return new ColorGradient(top, bottom);
			}
		}

		/// <summary>The drag data; the default is a DragDropContent of the nodes.</summary>
		protected virtual DataObject CreateDragDataObject(List<Node> pNodes, DragDropEffects pAllowedEffects)
		{
			return new DragDropContent(this, pNodes);
		}
		#endregion

		#region Events
		public new event TreeEventHandler<MouseActionArgs> MouseDown;
		public new event TreeEventHandler<MouseActionArgs> MouseDoubleClick;
		public new event TreeEventHandler<KeyEventArgsEx> KeyUp;
		public event TreeEventHandler DataSourceChanged;
		/// <summary>After the focused (selected) node changed.</summary>
		public event TreeEventHandler FocusedNodeChanged;
		public event TreeEventHandler<HotNodeChangedEventArgs> HotNodeChanged;
		/// <summary>Before a drag of nodes starts; Cancel stops it.</summary>
		public event TreeEventHandler<DragStartingEventArgsEx> DragStarting;
		/// <summary>Before a node expands (fill LoadOnDemand nodes here).</summary>
		public event TreeEventHandler<NodeExpandingEventArgs> NodeExpanding;
		public event TreeEventHandler<NodeCompareEventArgs> NodePostCompareAudit;
		public event TreeEventHandler<GroupNodeEventArgs> IsGroupNodes;
		/// <summary>Asked for the values of VirtualMode node controls.</summary>
		public event NodeControlValueGetEventHandler NodeControlValueGet;
		public event TreeEventHandler<FormatValueEventArgs> NodeControlFormatValue;
		public event TreeEventHandler<MeasureObjectEventArgs> MeasureNodeControlCustomArea;
		public event TreeEventHandler<NodeControlDrawEventArgs> PaintNodeControlCustomArea;
		public event TreeEventHandler<PopupShowingEventArgs> NodeControlPopupShowing;

		internal void RaiseDataSourceChanged() { if (DataSourceChanged != null) DataSourceChanged(this); }
		internal void RaiseNodeExpanding(Node node) { if (NodeExpanding != null) NodeExpanding(this, new NodeExpandingEventArgs(node)); }
		#endregion

		#region Selection, hot node, changes
		internal Node HotNode { get { return _hot; } }
		internal bool IsNodeSelected(Node node) { return _selection.Contains(node); }

		internal void SelectNodeCore(Node node, bool clearOthers)
		{
			if (clearOthers) _selection.Clear();
			if (!_selection.Contains(node)) _selection.Add(node);
			SetFocused(node);
			OnNodesChanged();
		}

		private void SetFocused(Node node)
		{
			if (_focused == node) return;
			_focused = node;
			if (FocusedNodeChanged != null) FocusedNodeChanged(this);
		}

		private void SetHot(Node node)
		{
			if (_hot == node) return;
			_hot = node;
			Invalidate();
			if (HotNodeChanged != null) HotNodeChanged(this, new HotNodeChangedEventArgs(node));
		}

		internal void OnNodeDetaching(Node node, bool removeFromSource)
		{
			bool inside(Node n) { for (Node p = n; p != null; p = p._parent) if (p == node) return true; return false; }
			_selection.RemoveAll(n => inside(n));
			if (_focused != null && inside(_focused)) _focused = null;
			if (_hot != null && inside(_hot)) _hot = null;
			if (_editNode != null && inside(_editNode)) EndEdit(false);
			_customSizes.Remove(node);
			if (removeFromSource) DataBinding.PushRemoval(node);
		}

		internal void OnNodeMoved(Node node, object unused) { DataBinding.PushParent(node); }

		internal void OnHostedControlChanged(Control old)
		{
			if (old != null && old.Parent == this) { Controls.Remove(old); _hosted.Remove(old); }
		}

		internal void OnNodeChanged(Node node)
		{
			_customSizes.Remove(node);
			OnNodesChanged();
		}

		internal void OnNodesChanged()
		{
			_layoutDirty = true;
			if (_updateCount == 0 && IsHandleCreated) { Invalidate(); PlaceHostedControlsSoon(); }
		}

		private bool _placePending;
		private void PlaceHostedControlsSoon()
		{
			if (_hosted.Count == 0 && !HasHostNodes()) return;
			if (_placePending) return;
			_placePending = true;
			BeginInvoke((MethodInvoker)delegate { _placePending = false; if (!IsDisposed && IsHandleCreated) EnsureLayout(); });
		}

		private bool HasHostNodes()
		{
			foreach (Node n in _root.Nodes) if (n is NodeWithControl) return true;
			return false;
		}
		#endregion

		#region Values
		internal object GetNodeControlValue(NodeControl control, Node node)
		{
			if (control is NodeImage img)
			{
				if (img.VirtualMode)
				{
					NodeControlValueEventArgs a = new NodeControlValueEventArgs(node, control);
					if (NodeControlValueGet != null && NodeControlValueGet(this, a)) return a.Value;
					return null;
				}
				if (img.UseStateImages)
				{
					if (node.HasChildren || node.LoadOnDemand)
						return node.Expanded || Options.Node.AlwaysExpanded ? StateImages.GroupExpanded : StateImages.GroupCollapsed;
					return (node as NodeWithImage)?.Image;
				}
			}
			if (!string.IsNullOrEmpty(control.DataFieldName))
			{
				object target = node is BindableNode bn && MemberAccess.Has(bn.BoundObject, control.DataFieldName) ? bn.BoundObject : node;
				return MemberAccess.Get(target, control.DataFieldName);
			}
			if (control is NodeImage) return (node as NodeWithImage)?.Image;
			return node.Text;
		}

		internal string GetNodeControlText(BaseTextControl control, Node node)
		{
			object value = GetNodeControlValue(control, node);
			string text = control.FormatDefault(value);
			if (control.DisplayFormat.Enabled && NodeControlFormatValue != null)
			{
				FormatValueEventArgs a = new FormatValueEventArgs(node, control.DataFieldName, value, text);
				NodeControlFormatValue(this, a);
				text = a.FormattedValue ?? string.Empty;
			}
			return text;
		}

		internal Font GetBoldFont(Font f)
		{
			if (f != Font) return new Font(f, FontStyle.Bold);
			if (_boldFont == null || _boldFont.Size != Font.Size) _boldFont = new Font(Font, FontStyle.Bold);
			return _boldFont;
		}

		internal Size GetCustomAreaSize(NodeExpandablePanel panel, Node node)
		{
			if (_customSizes.TryGetValue(node, out Size s)) return s;
			s = Size.Empty;
			if (MeasureNodeControlCustomArea != null)
			{
				using (Graphics g = CreateGraphics())
				{
					MeasureObjectEventArgs a = new MeasureObjectEventArgs(node, panel, new DrawContext(g, Rectangle.Empty));
					MeasureNodeControlCustomArea(this, a);
					s = a.Size;
				}
			}
			_customSizes[node] = s;
			return s;
		}

		internal void RaisePaintCustomArea(NodeExpandablePanel panel, Node node, DrawContext context)
		{
			if (PaintNodeControlCustomArea != null) PaintNodeControlCustomArea(this, new NodeControlDrawEventArgs(node, panel, context));
		}
		#endregion

		#region Data binding, sorting
		internal void RebuildBoundNodes()
		{
			HashSet<object> expanded = new HashSet<object>();
			foreach (Node n in _root.AllNodes)
				if (n.Expanded && n is BindableNode b) expanded.Add(b.BoundObject);
			_updateCount++;
			try
			{
				_root.Nodes.Clear();
				_selection.Clear();
				_focused = null;
				foreach (BindableNode n in DataBinding.BuildNodes()) _root.Nodes.Add(n);
				foreach (Node n in _root.AllNodes)
					if (expanded.Contains(((BindableNode)n).BoundObject)) n.SetExpandedSilently(true);
				if (_liveSort && _sortColumn != null && _sortColumn.SortOrder != SortOrder.None)
					SortChildren(_root, _sortColumn.SortOrder, true, _sortColumn);
			}
			finally { _updateCount--; }
			_customSizes.Clear();
			OnNodesChanged();
		}

		internal void OnColumnSortChanged(TreeColumn column)
		{
			if (column.SortOrder != SortOrder.None)
			{
				foreach (TreeColumn c in Columns) if (c != column) c.SetSortOrderSilently(SortOrder.None);
				_sortColumn = column;
				_liveSort = true;
				SortAll();
			}
			else if (_sortColumn == column) _sortColumn = null;
			OnNodesChanged();
		}

		private void SortAll()
		{
			SortChildren(_root, _sortColumn.SortOrder, true, _sortColumn);
		}

		internal void SortChildren(Node parent, SortOrder order, bool recursive, TreeColumn column)
		{
			if (column == null && _sortColumn != null && _sortColumn.SortOrder != SortOrder.None) column = _sortColumn;
			parent.Nodes.SortCore(new NodeComparer(this, column, order), recursive);
			DataBinding.PushOrder();
			OnNodesChanged();
		}

		private object SortValue(Node node, TreeColumn column)
		{
			if (column != null)
				foreach (NodeControl c in NodeControls)
					if (c.ColumnId == column.Id && c.IsTextual)
						return c is NodeExpandablePanel ? node.Text : GetNodeControlValue(c, node);
			return node.Text;
		}

		private sealed class NodeComparer : IComparer<Node>
		{
			private readonly FlexibleTreeView _t; private readonly TreeColumn _c; private readonly SortOrder _o;
			public NodeComparer(FlexibleTreeView t, TreeColumn c, SortOrder o) { _t = t; _c = c; _o = o; }

			public int Compare(Node a, Node b)
			{
				if (_t.Options.Sorting.GroupsAlwaysOnTop)
				{
					GroupNodeEventArgs g = new GroupNodeEventArgs(a, b)
					{ IsNode1Group = a.HasChildren || a.LoadOnDemand, IsNode2Group = b.HasChildren || b.LoadOnDemand };
					if (_t.IsGroupNodes != null) _t.IsGroupNodes(_t, g);
					if (g.IsNode1Group != g.IsNode2Group) return g.IsNode1Group ? -1 : 1;
				}
				int r = CompareValues(_t.SortValue(a, _c), _t.SortValue(b, _c));
				if (_t.Options.Sorting.NodePostCompareAudit && _t.NodePostCompareAudit != null)
				{
					NodeCompareEventArgs e = new NodeCompareEventArgs(a, b, _o);
					_t.NodePostCompareAudit(_t, e);
					if (e.Result == eCompareResult.Less) r = -1;
					else if (e.Result == eCompareResult.Greater) r = 1;
				}
				return _o == SortOrder.Descending ? -r : r;
			}

			private static int CompareValues(object x, object y)
			{
				if (x == null || y == null) return x == null ? (y == null ? 0 : -1) : 1;
				if (x is string || y is string) return string.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase);
				if (x.GetType() == y.GetType() && x is IComparable c) return c.CompareTo(y);
				return string.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase);
			}
		}
		#endregion

		#region Layout
		internal int RowBaseHeight
		{
			get { return _preferredNodeHeight > 0 ? Math.Max(_preferredNodeHeight, Font.Height + 2) : Font.Height + 6; }
		}

		private int HeaderH { get { return Options.Column.ShowColumnHeader && Columns.Count > 0 ? HeaderHeight : 0; } }

		private int ViewWidth { get { return ClientSize.Width - (_vscroll.Visible ? _vscroll.Width : 0); } }

		private void EnsureLayout()
		{
			if (!_layoutDirty) return;
			_layoutDirty = false;
			BuildColumnBoxes();
			_rows.Clear();
			_rowOf.Clear();
			int top = 0;
			using (Graphics g = CreateGraphics())
			{
				AddRows(_root, 0, ref top, g);
				bool sized = false;
				foreach (ColumnBox box in _cols)
				{
					if (box.Column == null || !box.Column.AutoSize) continue;
					int w = 20;
					foreach (Row r in _rows)
					{
						int cw = 4 + (box == _cols[0] ? ContentIndent(r.Node, r.Level) : 0);
						foreach (NodeControl nc in NodeControls)
							if (nc.Visible && nc.ColumnId == box.Id && !(nc is NodePopupContainer)) cw += nc.MeasureWidth(r.Node, g);
						w = Math.Max(w, cw);
					}
					box.Column.SetWidthSilently(w);
					sized = true;
				}
				if (sized) BuildColumnBoxes();
			}
			_contentHeight = top;
			int view = ClientSize.Height - HeaderH;
			bool need = _contentHeight > view && view > 0;
			if (need != _vscroll.Visible) { _vscroll.Visible = need; BuildColumnBoxes(); }
			if (need)
			{
				_vscroll.Maximum = _contentHeight;
				_vscroll.LargeChange = Math.Max(1, view);
				_vscroll.SmallChange = RowBaseHeight;
				int max = Math.Max(0, _contentHeight - view);
				if (_scrollY > max) _scrollY = max;
				_vscroll.Value = _scrollY;
			}
			else _scrollY = 0;
			PlaceHostedControls();
		}

		private void BuildColumnBoxes()
		{
			List<ColumnBox> boxes = new List<ColumnBox>();
			int width = ViewWidth;
			if (Columns.Count == 0) boxes.Add(new ColumnBox { Id = 0, X = 0, Width = width });
			else
			{
				int x = 0;
				foreach (TreeColumn c in Columns)
					if (c.Visible) { boxes.Add(new ColumnBox { Column = c, Id = c.Id, X = x, Width = c.Width }); x += c.Width; }
				if (boxes.Count > 0 && Options.Column.AutoFitColumns)
				{
					ColumnBox last = boxes[boxes.Count - 1];
					last.Width = Math.Max(20, width - last.X);
				}
			}
			_cols = boxes;
		}

		private void AddRows(Node parent, int level, ref int top, Graphics g)
		{
			bool always = Options.Node.AlwaysExpanded;
			foreach (Node n in parent.Nodes)
			{
				Row r = new Row { Node = n, Top = top, Level = level };
				r.Height = MeasureRowHeight(n, level, g);
				_rowOf[n] = _rows.Count;
				_rows.Add(r);
				top += r.Height;
				if (n.Expanded || always) AddRows(n, level + 1, ref top, g);
			}
		}

		private int MeasureRowHeight(Node n, int level, Graphics g)
		{
			int h = RowBaseHeight;
			if (n is NodeWithControl nwc && nwc.Container.Control != null && _cols.Count > 0)
			{
				Control c = nwc.Container.Control;
				int avail = Math.Max(0, _cols[0].Width - ContentIndent(n, level) - 4);
				if (c is IAttachableControl ac) ac.ProposePreferredSize(null, new Size(avail, c.Height));
				h = Math.Max(h, c.Height + 4);
			}
			foreach (NodeControl nc in NodeControls)
			{
				if (nc is NodeExpandablePanel p && p.Visible && p.IsPanelExpanded(n))
				{
					Size s = GetCustomAreaSize(p, n);
					if (!s.IsEmpty) h = Math.Max(h, RowBaseHeight + s.Height + 2);
				}
			}
			return h;
		}

		private bool ShowsPlusMinus(int level)
		{
			return level == 0 ? Options.Appearance.ShowRootPlusMinus : Options.Appearance.ShowChildPlusMinus;
		}

		private int ContentIndent(Node n, int level)
		{
			int x = 2 + level * Indent;
			if (ShowsPlusMinus(level)) x += Indent;
			if (n.CheckType != eCheckType.None) x += Indent;
			return x;
		}

		private int RowY(Row r) { return HeaderH + r.Top - _scrollY; }

		/// <summary>The parts of a row (client coordinates).</summary>
		private List<Part> LayoutRow(Row r, Graphics g)
		{
			List<Part> parts = new List<Part>();
			int y = RowY(r), h = RowBaseHeight;
			for (int ci = 0; ci < _cols.Count; ci++)
			{
				ColumnBox col = _cols[ci];
				int x = col.X + 2, right = col.X + col.Width;
				if (ci == 0)
				{
					x += r.Level * Indent;
					if (ShowsPlusMinus(r.Level))
					{
						if (r.Node.HasChildren || r.Node.LoadOnDemand)
							parts.Add(new Part { Kind = PartKind.PlusMinus, Bounds = new Rectangle(x, y, Indent, h) });
						x += Indent;
					}
					if (r.Node.CheckType != eCheckType.None)
					{
						parts.Add(new Part { Kind = PartKind.Check, Bounds = new Rectangle(x, y, Indent, h) });
						x += Indent;
					}
				}
				List<NodeControl> controls = new List<NodeControl>();
				foreach (NodeControl nc in NodeControls)
					if (nc.Visible && (nc.ColumnId == col.Id || (Columns.Count == 0)) && !(nc is NodePopupContainer)) controls.Add(nc);
				if (controls.Count == 0 && ci == 0 && !(r.Node is NodeWithControl))
				{
					if (r.Node is NodeWithImage)
					{
						parts.Add(new Part { Kind = PartKind.Content, Bounds = new Rectangle(x, y, Indent + 2, h), Control = DefaultImage });
						x += Indent + 2;
					}
					controls.Add(DefaultText);
				}
				for (int i = 0; i < controls.Count; i++)
				{
					NodeControl nc = controls[i];
					int w = nc.MeasureWidth(r.Node, g);
					bool last = i == controls.Count - 1;
					if ((nc is BaseTextControl t && t.FillFreeSpace) || (last && ci == 0) || (last && nc.IsTextual)) w = Math.Max(w, right - x);
					w = Math.Min(w, Math.Max(0, right - x));
					parts.Add(new Part { Kind = PartKind.Content, Bounds = new Rectangle(x, y, w, r.Height), Control = nc });
					if (nc is NodeExpandablePanel p && !GetCustomAreaSize(p, r.Node).IsEmpty)
						parts.Add(new Part { Kind = PartKind.Glyph, Bounds = Rectangle.Inflate(p.GlyphBounds(r.Node, new Rectangle(x, y, w, r.Height), g), 3, 3), Control = p });
					x += w;
				}
				if (ci == 0 && r.Node is NodeWithControl)
					parts.Add(new Part { Kind = PartKind.Content, Bounds = new Rectangle(x, y + 2, Math.Max(0, right - x - 2), r.Height - 4) });
			}
			return parts;
		}

		private NodeImage _defaultImage;
		private NodeTextBox _defaultText;
		private NodeImage DefaultImage { get { if (_defaultImage == null) _defaultImage = new NodeImage { Tree = this }; return _defaultImage; } }
		private NodeTextBox DefaultText { get { if (_defaultText == null) _defaultText = new NodeTextBox { Tree = this }; return _defaultText; } }

		private void PlaceHostedControls()
		{
			if (_layoutDirty) { EnsureLayout(); return; }
			HashSet<Control> placed = new HashSet<Control>();
			int viewTop = HeaderH, viewBottom = ClientSize.Height;
			using (Graphics g = CreateGraphics())
			{
				foreach (Row r in _rows)
				{
					if (!(r.Node is NodeWithControl nwc) || nwc.Container.Control == null) continue;
					Control c = nwc.Container.Control;
					int y = RowY(r);
					if (y + r.Height < viewTop || y > viewBottom) continue;
					Rectangle box = Rectangle.Empty;
					foreach (Part p in LayoutRow(r, g)) if (p.Kind == PartKind.Content && p.Control == null) box = p.Bounds;
					if (c.Parent != this) { Controls.Add(c); HookHosted(c); }
					_hosted.Add(c);
					c.Location = new Point(box.X, box.Y);
					c.Visible = true;
					placed.Add(c);
				}
			}
			foreach (Control c in _hosted) if (!placed.Contains(c) && c.Parent == this) c.Visible = false;
			_vscroll.BringToFront();
		}

		private readonly HashSet<Control> _hooked = new HashSet<Control>();
		private void HookHosted(Control c)
		{
			if (!_hooked.Add(c)) return;
			c.MouseDown += (s, e) => { Point p = PointToClient(((Control)s).PointToScreen(e.Location)); Focus(); OnMouseDown(new MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta)); };
			c.MouseMove += (s, e) => { Point p = PointToClient(((Control)s).PointToScreen(e.Location)); OnMouseMove(new MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta)); };
			foreach (Control child in c.Controls) HookHosted(child);
			c.ControlAdded += (s, e) => HookHosted(e.Control);
		}

		internal void ScrollIntoView(Node node)
		{
			EnsureLayout();
			if (!_rowOf.TryGetValue(node, out int i)) return;
			Row r = _rows[i];
			int view = ClientSize.Height - HeaderH;
			if (r.Top < _scrollY) _scrollY = r.Top;
			else if (r.Top + r.Height > _scrollY + view) _scrollY = Math.Max(0, r.Top + r.Height - view);
			if (_vscroll.Visible) _vscroll.Value = Math.Min(_scrollY, Math.Max(0, _vscroll.Maximum));
			PlaceHostedControls();
			Invalidate();
		}

		private Row RowAt(int y)
		{
			EnsureLayout();
			if (y < HeaderH) return null;
			int cy = y - HeaderH + _scrollY;
			int lo = 0, hi = _rows.Count - 1;
			while (lo <= hi)
			{
				int mid = (lo + hi) / 2;
				Row r = _rows[mid];
				if (cy < r.Top) hi = mid - 1;
				else if (cy >= r.Top + r.Height) lo = mid + 1;
				else return r;
			}
			return null;
		}

		internal Part HitTest(Point p, out Node node)
		{
			Row r = RowAt(p.Y);
			node = r != null ? r.Node : null;
			if (r == null) return new Part { Kind = PartKind.None };
			using (Graphics g = CreateGraphics())
			{
				Part content = null;
				foreach (Part part in LayoutRow(r, g))
				{
					if (!part.Bounds.Contains(p)) continue;
					if (part.Kind != PartKind.Content) return part;
					if (content == null) content = part;
				}
				return content ?? new Part { Kind = PartKind.Content };
			}
		}
		#endregion

		#region Painting
		protected override void OnPaint(PaintEventArgs e)
		{
			EnsureLayout();
			Graphics g = e.Graphics;
			if (Options.Appearance.AntiAlias) g.SmoothingMode = SmoothingMode.AntiAlias;
			ColorGradient back = GetColorGradient(eColorGradient.Back);
			Rectangle client = ClientRectangle;
			if (client.Width <= 0 || client.Height <= 0) return;
			using (Brush b = new LinearGradientBrush(new Rectangle(client.X, client.Y, client.Width, client.Height + 1), back.Top, back.Bottom, 90f))
				g.FillRectangle(b, client);
			foreach (ColumnBox col in _cols)
			{
				if (col.Column == null) continue;
				ColorGradient cg = col.Column.Style.NodesBackgroundColor;
				if (cg.Top.IsEmpty && cg.Bottom.IsEmpty) continue;
				Color t = cg.Top.IsEmpty ? back.Top : cg.Top, bt = cg.Bottom.IsEmpty ? t : cg.Bottom;
				Rectangle cr = new Rectangle(col.X, HeaderH, col.Width, Math.Max(1, client.Height - HeaderH));
				using (Brush b = new LinearGradientBrush(new Rectangle(cr.X, cr.Y, cr.Width, cr.Height + 1), t, bt, 90f)) g.FillRectangle(b, cr);
			}
			int viewTop = HeaderH, viewBottom = client.Height;
			bool focused = ContainsFocus;
			foreach (Row r in _rows)
			{
				int y = RowY(r);
				if (y + r.Height < viewTop || y > viewBottom) continue;
				PaintRow(g, r, y, focused);
			}
			if (HeaderH > 0) PaintHeader(g);
			if (Options.Column.ShowVertLines)
				using (Pen p = new Pen(Color.FromArgb(60, Color.Gray)))
					foreach (ColumnBox col in _cols) g.DrawLine(p, col.X + col.Width - 1, HeaderH, col.X + col.Width - 1, client.Height);
			using (Pen p = new Pen(Colors.Appearance.TreeBorder)) g.DrawRectangle(p, 0, 0, client.Width - 1, client.Height - 1);
		}

		private void PaintRow(Graphics g, Row r, int y, bool focused)
		{
			Node n = r.Node;
			Rectangle rowRect = new Rectangle(0, y, ViewWidth, r.Height);
			Color? fill = null;
			if (_selection.Contains(n)) fill = GetColorGradient(focused ? eColorGradient.Selected : eColorGradient.SelectedNoFocus).Top;
			else if ((n == _hot && Options.Selection.HoverStyle == eHoverStyle.Background) || (DragDropState.IsDragging && DragDropState.TargetNode == n
				&& (DragDropState.Position == eDropPosition.Inside || DragDropState.Position == eDropPosition.Over)))
				fill = GetColorGradient(focused ? eColorGradient.Hot : eColorGradient.HotNoFocus).Top;
			if (fill.HasValue) using (Brush b = new SolidBrush(fill.Value)) g.FillRectangle(b, rowRect);
			if (n == _focused && focused) ControlPaint.DrawFocusRectangle(g, rowRect);
			Color lineColor = Color.FromArgb(150, Color.Gray);
			if (Options.Appearance.ShowLines && _cols.Count > 0 && (ShowsPlusMinus(r.Level) || r.Level > 0))
			{
				using (Pen p = new Pen(lineColor) { DashStyle = DashStyle.Dot })
				{
					int cx = _cols[0].X + 2 + r.Level * Indent + Indent / 2, cy = y + RowBaseHeight / 2;
					g.DrawLine(p, cx, cy, cx + Indent / 2, cy);
					g.DrawLine(p, cx, y, cx, n.Index < (n._parent.Nodes.Count - 1) ? y + r.Height : cy);
				}
			}
			foreach (Part part in LayoutRow(r, g))
			{
				switch (part.Kind)
				{
					case PartKind.PlusMinus:
						{
							Rectangle b = new Rectangle(part.Bounds.X + 4, part.Bounds.Y + (RowBaseHeight - 9) / 2, 8, 8);
							g.FillRectangle(Brushes.White, b);
							g.DrawRectangle(Pens.Gray, b);
							g.DrawLine(Pens.Black, b.X + 2, b.Y + 4, b.X + 6, b.Y + 4);
							if (!(n.Expanded || Options.Node.AlwaysExpanded)) g.DrawLine(Pens.Black, b.X + 4, b.Y + 2, b.X + 4, b.Y + 6);
							break;
						}
					case PartKind.Check:
						{
							Rectangle b = new Rectangle(part.Bounds.X + 1, part.Bounds.Y + (RowBaseHeight - 13) / 2, 13, 13);
							ControlPaint.DrawCheckBox(g, b, n.CheckState == eCheckState.Checked ? ButtonState.Checked | ButtonState.Flat : ButtonState.Flat);
							break;
						}
					case PartKind.Content:
						if (part.Control != null)
						{
							GraphicsState st = g.Save();
							Rectangle clip = part.Control is NodeExpandablePanel
								? new Rectangle(part.Bounds.X, part.Bounds.Y, Math.Max(part.Bounds.Width, ViewWidth - part.Bounds.X), part.Bounds.Height) : part.Bounds;
							g.SetClip(clip);
							part.Control.Draw(n, new DrawContext(g, part.Bounds));
							g.Restore(st);
						}
						break;
				}
			}
			if (DragDropState.IsDragging && DragDropState.TargetNode == n)
			{
				int x0 = _cols.Count > 0 ? _cols[0].X + 2 + r.Level * Indent : 0;
				using (Pen p = new Pen(SystemColors.Highlight, 2))
				{
					if (DragDropState.Position == eDropPosition.Before) g.DrawLine(p, x0, y + 1, ViewWidth, y + 1);
					else if (DragDropState.Position == eDropPosition.After) g.DrawLine(p, x0, y + r.Height - 1, ViewWidth, y + r.Height - 1);
				}
			}
		}

		private void PaintHeader(Graphics g)
		{
			Rectangle hr = new Rectangle(0, 0, ViewWidth, HeaderH);
			g.FillRectangle(SystemBrushes.Control, hr);
			foreach (ColumnBox col in _cols)
			{
				if (col.Column == null) continue;
				Rectangle r = new Rectangle(col.X, 0, col.Width, HeaderH);
				ControlPaint.DrawBorder3D(g, r, Border3DStyle.Etched, Border3DSide.Right | Border3DSide.Bottom);
				TextFormatFlags f = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine;
				ContentAlignment a = col.Column.TextAlign;
				if (a == ContentAlignment.MiddleCenter || a == ContentAlignment.TopCenter || a == ContentAlignment.BottomCenter) f |= TextFormatFlags.HorizontalCenter;
				else if (a == ContentAlignment.MiddleRight || a == ContentAlignment.TopRight || a == ContentAlignment.BottomRight) f |= TextFormatFlags.Right;
				TextRenderer.DrawText(g, col.Column.Text, Font, Rectangle.Inflate(r, -4, 0), SystemColors.ControlText, f);
				if (Options.Column.ShowSortArrow && col.Column.SortOrder != SortOrder.None && col.Width > 16)
				{
					int ax = r.Right - 12, ay = HeaderH / 2;
					Point[] tri = col.Column.SortOrder == SortOrder.Ascending
						? new[] { new Point(ax, ay + 2), new Point(ax + 8, ay + 2), new Point(ax + 4, ay - 2) }
						: new[] { new Point(ax, ay - 2), new Point(ax + 8, ay - 2), new Point(ax + 4, ay + 2) };
					g.FillPolygon(Brushes.Gray, tri);
				}
			}
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			_layoutDirty = true;
			Invalidate();
			if (IsHandleCreated) PlaceHostedControlsSoon();
		}

		protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); _customSizes.Clear(); OnNodesChanged(); }
		protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
		protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
		protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); _layoutDirty = true; }
		#endregion

		#region Mouse
		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (_editor != null) EndEdit(true);
			if (!Focused && !ContainsFocus) Focus();
			_dragCandidate = null;
			if (e.Y < HeaderH) { HeaderClick(e); base.OnMouseDown(e); return; }
			Part part = HitTest(e.Location, out Node node);
			MouseActionArgs before = new MouseActionArgs(e.Button, e.Location, node, true);
			if (MouseDown != null && node != null) MouseDown(this, before);
			if (!before.Handled)
			{
				DefaultMouseAction(e, part, node);
				MouseActionArgs after = new MouseActionArgs(e.Button, e.Location, node, false);
				if (MouseDown != null) MouseDown(this, after);
			}
			base.OnMouseDown(e);
		}

		private void DefaultMouseAction(MouseEventArgs e, Part part, Node node)
		{
			if (e.Button == MouseButtons.Right)
			{
				if (node != null && !node.IsSelected) SelectNodeCore(node, true);
				return;
			}
			if (e.Button != MouseButtons.Left) return;
			if (node == null) { ClearSelection(false); return; }
			switch (part.Kind)
			{
				case PartKind.PlusMinus: node.Expanded = !node.Expanded; return;
				case PartKind.Check: node.CheckState = node.CheckState == eCheckState.Checked ? eCheckState.Unchecked : eCheckState.Checked; return;
				case PartKind.Glyph: ((NodeExpandablePanel)part.Control).TogglePanel(node); return;
			}
			bool multi = Options.Selection.SelectionMode == eNodeSelectionMode.Multiple;
			if (multi && (ModifierKeys & Keys.Control) != 0)
			{
				if (_selection.Contains(node)) { _selection.Remove(node); OnNodesChanged(); }
				else SelectNodeCore(node, false);
			}
			else if (multi && (ModifierKeys & Keys.Shift) != 0 && _focused != null) SelectRange(_focused, node);
			else if (!node.IsSelected || _selection.Count > 1 && !DragDropOptions.AllowDrag) SelectNodeCore(node, true);
			else SetFocused(node);
			_dragCandidate = node;
			_mouseDownAt = e.Location;
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			// a click on one of several selected nodes (no drag) selects only it
			if (_dragCandidate != null && e.Button == MouseButtons.Left && _selection.Count > 1 && (ModifierKeys & (Keys.Control | Keys.Shift)) == 0)
				SelectNodeCore(_dragCandidate, true);
			_dragCandidate = null;
			_resizing = null;
			base.OnMouseUp(e);
		}

		private void SelectRange(Node from, Node to)
		{
			EnsureLayout();
			if (!_rowOf.TryGetValue(from, out int a) || !_rowOf.TryGetValue(to, out int b)) { SelectNodeCore(to, true); return; }
			_selection.Clear();
			for (int i = Math.Min(a, b); i <= Math.Max(a, b); i++) _selection.Add(_rows[i].Node);
			SetFocused(to);
			OnNodesChanged();
		}

		private TreeColumn _resizing;
		private int _resizeX, _resizeWidth;

		private TreeColumn ColumnEdgeAt(int x)
		{
			foreach (ColumnBox col in _cols)
				if (col.Column != null && Math.Abs(x - (col.X + col.Width)) <= 3) return col.Column;
			return null;
		}

		/// <summary>A press on a column's right edge starts resizing it; elsewhere it sorts.</summary>
		private void HeaderClick(MouseEventArgs e)
		{
			if (e.Button != MouseButtons.Left) return;
			_resizing = ColumnEdgeAt(e.X);
			if (_resizing != null) { _resizeX = e.X; _resizeWidth = _resizing.Width; return; }
			foreach (ColumnBox col in _cols)
			{
				if (col.Column == null || e.X < col.X || e.X >= col.X + col.Width || !col.Column.Sortable) continue;
				col.Column.SortOrder = col.Column.SortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			if (_resizing != null)
			{
				if (e.Button == MouseButtons.Left) { _resizing.AutoSize = false; _resizing.Width = Math.Max(10, _resizeWidth + e.X - _resizeX); return; }
				_resizing = null;
			}
			Cursor = e.Y < HeaderH && ColumnEdgeAt(e.X) != null ? Cursors.VSplit : Cursors.Default;
			if (_dragCandidate != null && e.Button == MouseButtons.Left && DragDropOptions.AllowDrag)
			{
				Size ds = SystemInformation.DragSize;
				if (Math.Abs(e.X - _mouseDownAt.X) > ds.Width || Math.Abs(e.Y - _mouseDownAt.Y) > ds.Height)
				{
					Node start = _dragCandidate;
					_dragCandidate = null;
					StartDrag(start);
					base.OnMouseMove(e);
					return;
				}
			}
			Row r = e.Y >= HeaderH ? RowAt(e.Y) : null;
			SetHot(r != null ? r.Node : null);
			base.OnMouseMove(e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			if (!ClientRectangle.Contains(PointToClient(Cursor.Position))) SetHot(null);
			base.OnMouseLeave(e);
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			if (_vscroll.Visible)
			{
				int v = _scrollY - Math.Sign(e.Delta) * 3 * RowBaseHeight;
				_vscroll.Value = Math.Max(0, Math.Min(v, Math.Max(0, _vscroll.Maximum - _vscroll.LargeChange + 1)));
			}
			base.OnMouseWheel(e);
		}

		protected override void OnMouseDoubleClick(MouseEventArgs e)
		{
			if (e.Y >= HeaderH)
			{
				Part part = HitTest(e.Location, out Node node);
				MouseActionArgs before = new MouseActionArgs(e.Button, e.Location, node, true);
				if (MouseDoubleClick != null) MouseDoubleClick(this, before);
				if (!before.Handled)
				{
					if (node != null && e.Button == MouseButtons.Left && part.Kind == PartKind.Content && (node.HasChildren || node.LoadOnDemand))
					{
						if (node.Expanded && Options.Node.AutoCollapseMode == eNodeExpansionMode.Both) node.Expanded = false;
						else if (!node.Expanded && Options.Node.AutoExpandMode == eNodeExpansionMode.Both) node.Expanded = true;
					}
				}
			}
			base.OnMouseDoubleClick(e);
		}
		#endregion

		#region Keyboard
		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData & Keys.KeyCode)
			{
				case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Home: case Keys.End:
				case Keys.PageUp: case Keys.PageDown: case Keys.Enter: case Keys.Space: return true;
			}
			return base.IsInputKey(keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			EnsureLayout();
			Node cur = _focused ?? SelectedNode;
			int i = cur != null && _rowOf.TryGetValue(cur, out int k) ? k : -1;
			Node target = null;
			int page = Math.Max(1, (ClientSize.Height - HeaderH) / RowBaseHeight);
			switch (e.KeyCode)
			{
				case Keys.Up: target = i > 0 ? _rows[i - 1].Node : (i < 0 && _rows.Count > 0 ? _rows[0].Node : null); break;
				case Keys.Down: target = i + 1 < _rows.Count ? _rows[i + 1].Node : null; break;
				case Keys.Home: target = _rows.Count > 0 ? _rows[0].Node : null; break;
				case Keys.End: target = _rows.Count > 0 ? _rows[_rows.Count - 1].Node : null; break;
				case Keys.PageUp: target = _rows.Count > 0 ? _rows[Math.Max(0, i - page)].Node : null; break;
				case Keys.PageDown: target = _rows.Count > 0 ? _rows[Math.Min(_rows.Count - 1, Math.Max(0, i + page))].Node : null; break;
				case Keys.Left:
					if (cur != null) { if (cur.Expanded && cur.HasChildren && !Options.Node.AlwaysExpanded) cur.Expanded = false; else target = cur.Parent; }
					break;
				case Keys.Right:
					if (cur != null) { if (!cur.Expanded && (cur.HasChildren || cur.LoadOnDemand)) cur.Expanded = true; else if (cur.HasChildren) target = cur.Nodes[0]; }
					break;
				case Keys.Enter:
					if (cur != null && (cur.HasChildren || cur.LoadOnDemand)) cur.Expanded = !cur.Expanded;
					break;
				case Keys.Space:
					if (cur != null && cur.CheckType != eCheckType.None)
						cur.CheckState = cur.CheckState == eCheckState.Checked ? eCheckState.Unchecked : eCheckState.Checked;
					break;
			}
			if (target != null)
			{
				if (e.Shift && Options.Selection.SelectionMode == eNodeSelectionMode.Multiple && cur != null) { Node anchor = cur; SelectRange(SelectedNodesList.Count > 0 ? _selection[0] : anchor, target); }
				else SelectNodeCore(target, true);
				ScrollIntoView(target);
				e.Handled = true;
			}
			base.OnKeyDown(e);
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			KeyEventArgsEx before = new KeyEventArgsEx(e.KeyData, true);
			if (KeyUp != null) KeyUp(this, before);
			if (!before.Handled)
			{
				if (e.KeyData == Keys.F2 && SelectedNode != null) BeginEdit(SelectedNode);
				if (KeyUp != null) KeyUp(this, new KeyEventArgsEx(e.KeyData, false));
			}
			base.OnKeyUp(e);
		}
		#endregion

		#region Inline editing
		/// <summary>Opens the inline editor of the first Editable NodeTextBox for the node (none when the
		/// node is bound and DataBinding.ReadOnly).</summary>
		internal bool BeginEdit(Node node)
		{
			EndEdit(true);
			if (node is BindableNode && DataBinding.ReadOnly) return false;
			NodeTextBox tb = null;
			foreach (NodeControl nc in NodeControls) if (nc is NodeTextBox t && t.Editable) { tb = t; break; }
			if (tb == null) return false;
			ScrollIntoView(node);
			if (!_rowOf.TryGetValue(node, out int i)) return false;
			Rectangle box = Rectangle.Empty;
			using (Graphics g = CreateGraphics())
			{
				foreach (Part p in LayoutRow(_rows[i], g))
					if (p.Kind == PartKind.Content && (p.Control == tb || (box.IsEmpty && p.Control != null && p.Control.IsTextual && (!tb.Visible && p.Control.ColumnId == tb.ColumnId))))
						box = p.Bounds;
			}
			if (box.IsEmpty) return false;
			_editNode = node;
			_editControl = tb;
			object value = GetNodeControlValue(tb, node);
			_editor = new TextBox { Text = value == null ? string.Empty : value.ToString(), BorderStyle = BorderStyle.FixedSingle };
			_editor.Bounds = new Rectangle(box.X, box.Y, Math.Max(box.Width, tb.MinEditorWidth), Math.Min(box.Height, RowBaseHeight + 2));
			_editor.KeyDown += (s, e) =>
			{
				if (e.KeyCode == Keys.Enter) { e.Handled = e.SuppressKeyPress = true; EndEdit(true); }
				else if (e.KeyCode == Keys.Escape) { e.Handled = e.SuppressKeyPress = true; EndEdit(false); }
			};
			_editor.Leave += (s, e) => EndEdit(true);
			Controls.Add(_editor);
			_editor.BringToFront();
			_editor.Focus();
			_editor.SelectAll();
			return true;
		}

		internal void EndEdit(bool commit)
		{
			TextBox ed = _editor;
			if (ed == null) return;
			_editor = null;
			Node node = _editNode;
			NodeTextBox tb = _editControl;
			_editNode = null;
			_editControl = null;
			if (commit && node != null)
			{
				string text = ed.Text;
				if (string.IsNullOrEmpty(tb.DataFieldName)) node.Text = text;
				else
				{
					object target = node is BindableNode bn && MemberAccess.Has(bn.BoundObject, tb.DataFieldName) ? bn.BoundObject : node;
					try { MemberAccess.Set(target, tb.DataFieldName, text); } catch (Exception) { }
				}
			}
			Controls.Remove(ed);
			ed.Dispose();
			Focus();
			OnNodesChanged();
		}
		#endregion

		#region Popup
		internal void ShowPopup(NodePopupContainer container, Node node, Point location)
		{
			PopupShowingEventArgs a = new PopupShowingEventArgs(node);
			if (NodeControlPopupShowing != null) NodeControlPopupShowing(this, a);
			if (a.PopupContent == null || a.PopupContent.Control == null) return;
			Control content = a.PopupContent.Control;
			Size size = !a.PopupSize.IsEmpty ? a.PopupSize : !a.PopupContent.Size.IsEmpty ? a.PopupContent.Size : content.Size;
			if (_popupHost == null || _popupHost.Control != content)
			{
				_popupHost = new ToolStripControlHost(content) { AutoSize = false, Margin = Padding.Empty, Padding = Padding.Empty };
				_popup = new ToolStripDropDown { AutoSize = false, Padding = Padding.Empty, AutoClose = true };
				_popup.Items.Add(_popupHost);
			}
			int border = container.ShowBorder ? 2 : 0;
			_popup.Padding = new Padding(border);
			_popupHost.Size = size;
			_popup.Size = new Size(size.Width + 2 * border, size.Height + 2 * border);
			_popup.Show(this, location);
			if (container.AutoFocus) content.Focus();
		}
		#endregion

		#region Drag and drop
		private void StartDrag(Node start)
		{
			List<Node> nodes = new List<Node>();
			if (start.IsSelected)
			{
				EnsureLayout();
				foreach (Row r in _rows) if (_selection.Contains(r.Node)) nodes.Add(r.Node);
			}
			if (nodes.Count == 0) nodes.Add(start);
			DragStartingEventArgsEx a = new DragStartingEventArgsEx(nodes);
			if (DragStarting != null) DragStarting(this, a);
			if (a.Cancel) return;
			DragDropEffects allowed = DragDropEffects.Move | DragDropEffects.Copy;
			DataObject data = CreateDragDataObject(nodes, allowed);
			if (data != null) DoDragDrop(data, allowed);
		}

		/// <summary>Computes TargetNode, Position and RealTargetNode for a client point. Position is
		/// Before in the top quarter of the row, After in the bottom quarter, and in between Over when
		/// the data are nodes dragged from another tree, else Inside; Inside (0) with no node.</summary>
		internal void UpdateDropState(IDataObject data, Point client)
		{
			Row r = RowAt(client.Y);
			Node target = r != null ? r.Node : null;
			eDropPosition pos = eDropPosition.Inside;
			if (r != null)
			{
				int y = client.Y - RowY(r);
				int edge = Math.Max(2, Math.Min(r.Height, RowBaseHeight) / 4);
				DragDropContent content = data != null ? data.GetData(typeof(DragDropContent)) as DragDropContent : null;
				if (y < edge) pos = eDropPosition.Before;
				else if (y >= r.Height - edge) pos = eDropPosition.After;
				else pos = content != null && content.Treeview != this ? eDropPosition.Over : eDropPosition.Inside;
			}
			DragDropState.TargetNode = target;
			DragDropState.Position = pos;
			DragDropState.RealTargetNode = target == null ? null
				: (pos == eDropPosition.Before || pos == eDropPosition.After) ? target.Parent : target;
		}

		/// <summary>The effect offered before DragOver handlers run: for this tree's own nodes the
		/// DropAction (None onto themselves or their descendants or with no target); Copy for nodes
		/// of another tree over a node; None for other data.</summary>
		private DragDropEffects DefaultEffect(IDataObject data, DragDropEffects allowed)
		{
			DragDropContent content = data.GetData(typeof(DragDropContent)) as DragDropContent;
			Node target = DragDropState.TargetNode;
			if (content == null || target == null) return DragDropEffects.None;
			if (content.Treeview != this) return allowed & DragDropEffects.Copy;
			if (DragDropOptions.DropAction == eDropAction.Copy) return allowed & DragDropEffects.Copy;
			Node container = DragDropState.RealTargetNode;
			foreach (Node n in content.Nodes)
			{
				if (n == target && DragDropState.Position != eDropPosition.Before && DragDropState.Position != eDropPosition.After) return DragDropEffects.None;
				for (Node p = container; p != null; p = p.Parent) if (p == n) return DragDropEffects.None;
			}
			return allowed & DragDropEffects.Move;
		}

		protected override void OnDragEnter(DragEventArgs e)
		{
			DragDropState.IsDragging = true;
			UpdateDropState(e.Data, PointToClient(new Point(e.X, e.Y)));
			e.Effect = DefaultEffect(e.Data, e.AllowedEffect);
			base.OnDragEnter(e);
			_lastDropEffect = e.Effect;
			Invalidate();
		}

		protected override void OnDragOver(DragEventArgs e)
		{
			DragDropState.IsDragging = true;
			Point p = PointToClient(new Point(e.X, e.Y));
			if (_vscroll.Visible && (p.Y < HeaderH + 10 || p.Y > ClientSize.Height - 10))
			{
				int v = _scrollY + (p.Y < HeaderH + 10 ? -RowBaseHeight : RowBaseHeight);
				_vscroll.Value = Math.Max(0, Math.Min(v, Math.Max(0, _vscroll.Maximum - _vscroll.LargeChange + 1)));
			}
			UpdateDropState(e.Data, p);
			e.Effect = DefaultEffect(e.Data, e.AllowedEffect);
			base.OnDragOver(e);
			_lastDropEffect = e.Effect;
			Invalidate();
		}

		protected override void OnDragLeave(EventArgs e)
		{
			DragDropState.IsDragging = false;
			Invalidate();
			base.OnDragLeave(e);
		}

		/// <summary>Moves this tree's own dragged nodes (when the effect is Move) before raising
		/// DragDrop, so handlers see the new shape.</summary>
		protected override void OnDragDrop(DragEventArgs e)
		{
			UpdateDropState(e.Data, PointToClient(new Point(e.X, e.Y)));
			DragDropEffects effect = _lastDropEffect;
			if (e.Effect == DragDropEffects.None) e.Effect = effect;
			try
			{
				DragDropContent content = e.Data.GetData(typeof(DragDropContent)) as DragDropContent;
				if (content != null && content.Treeview == this && effect == DragDropEffects.Move && DragDropOptions.DropAction == eDropAction.Move)
					MoveNodes(content.Nodes, DragDropState.TargetNode, DragDropState.Position);
				base.OnDragDrop(e);
			}
			finally
			{
				DragDropState.IsDragging = false;
				Invalidate();
			}
		}

		internal void MoveNodes(List<Node> nodes, Node target, eDropPosition position)
		{
			if (target == null) return;
			BeginUpdate();
			Node focused = _focused;
			try
			{
				Node after = null;
				foreach (Node n in nodes)
				{
					if (n == target) { after = n; continue; }
					bool invalid = false;
					Node container = position == eDropPosition.Before || position == eDropPosition.After ? target._parent : target;
					for (Node p = container; p != null; p = p._parent) if (p == n) invalid = true;
					if (invalid) continue;
					n._parent.Nodes.RemoveCore(n);
					if (position == eDropPosition.Before) target._parent.Nodes.Insert(after != null ? after.Index + 1 : target.Index, n);
					else if (position == eDropPosition.After) target._parent.Nodes.Insert((after ?? target).Index + 1, n);
					else { target.Nodes.Add(n); target.Expanded = true; }
					after = n;
					DataBinding.PushParent(n);
				}
				_selection.Clear();
				foreach (Node n in nodes) if (n.Treeview == this) _selection.Add(n);
				if (focused != null && focused.Treeview == this) _focused = focused;
				if (_selection.Count > 0 && !_selection.Contains(_focused)) SetFocused(_selection[_selection.Count - 1]);
			}
			finally { EndUpdate(); }
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (_popup != null) _popup.Dispose();
				if (_boldFont != null) _boldFont.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
