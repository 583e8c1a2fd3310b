// Stand-in for ARMSoft.FlexibleTreeView: option, colour, theme and column classes, and the
// reflection helper for DataFieldName/KeyFieldName, written from what the callers set and read.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView.Nodes;
using ARMSoft.FlexibleTreeView.Themes;

namespace ARMSoft.FlexibleTreeView
{
	public class TreeOptions
	{
		internal TreeOptions(FlexibleTreeView tree)
		{
			Column = new ColumnOptions(tree); Node = new NodeOptions(tree); Appearance = new AppearanceOptions(tree);
			Selection = new SelectionOptions(); Sorting = new SortingOptions();
		}
		public ColumnOptions Column { get; private set; }
		public NodeOptions Node { get; private set; }
		public AppearanceOptions Appearance { get; private set; }
		public SelectionOptions Selection { get; private set; }
		public SortingOptions Sorting { get; private set; }
	}

	public abstract class OptionsBase
	{
		internal readonly FlexibleTreeView Tree;
		internal OptionsBase(FlexibleTreeView tree) { Tree = tree; }
		internal void Set<T>(ref T field, T value) { field = value; if (Tree != null) Tree.OnNodesChanged(); }
	}

	public class ColumnOptions : OptionsBase
	{
		private bool _autoFit, _header = true, _arrow = true, _vertLines;
		internal ColumnOptions(FlexibleTreeView t) : base(t) { }
		/// <summary>The last visible column fills the remaining width.</summary>
		public bool AutoFitColumns { get { return _autoFit; } set { Set(ref _autoFit, value); } }
		public bool ShowColumnHeader { get { return _header; } set { Set(ref _header, value); } }
		public bool ShowSortArrow { get { return _arrow; } set { Set(ref _arrow, value); } }
		public bool ShowVertLines { get { return _vertLines; } set { Set(ref _vertLines, value); } }
	}

	public class NodeOptions : OptionsBase
	{
		private bool _always, _autoHeight;
		internal NodeOptions(FlexibleTreeView t) : base(t) { }
		/// <summary>Whether a double click collapses an expanded node (Both: yes).</summary>
		public eNodeExpansionMode AutoCollapseMode { get; set; } = eNodeExpansionMode.Both;
		/// <summary>Whether a double click expands a collapsed node (Both: yes).</summary>
		public eNodeExpansionMode AutoExpandMode { get; set; } = eNodeExpansionMode.Both;
		/// <summary>Every node shows its children; collapsing is ignored.</summary>
		public bool AlwaysExpanded { get { return _always; } set { Set(ref _always, value); } }
		/// <summary>Rows grow to their tallest content (custom areas, hosted controls).</summary>
		public bool AutoNodeHeight { get { return _autoHeight; } set { Set(ref _autoHeight, value); } }
	}

	public class AppearanceOptions : OptionsBase
	{
		private bool _childPm = true, _rootPm = true, _lines = true, _aa, _gray;
		internal AppearanceOptions(FlexibleTreeView t) : base(t) { }
		public bool ShowChildPlusMinus { get { return _childPm; } set { Set(ref _childPm, value); } }
		public bool ShowRootPlusMinus { get { return _rootPm; } set { Set(ref _rootPm, value); } }
		public bool ShowLines { get { return _lines; } set { Set(ref _lines, value); } }
		public bool AntiAlias { get { return _aa; } set { Set(ref _aa, value); } }
		public bool GrayscaleWhenDisabled { get { return _gray; } set { Set(ref _gray, value); } }
	}

	public class SelectionOptions
	{
		public eHoverStyle HoverStyle { get; set; } = eHoverStyle.None;
		public eNodeSelectionMode SelectionMode { get; set; } = eNodeSelectionMode.Single;
	}

	public class SortingOptions
	{
		/// <summary>Group nodes (IsGroupNodes, default: nodes with children) sort before the others.</summary>
		public bool GroupsAlwaysOnTop { get; set; }
		/// <summary>Raise NodePostCompareAudit for each comparison.</summary>
		public bool NodePostCompareAudit { get; set; }
	}

	public class DragDropOptions
	{
		private readonly FlexibleTreeView _tree;
		private bool _allowDrop;
		internal DragDropOptions(FlexibleTreeView tree) { _tree = tree; }
		public bool AllowDrag { get; set; }
		public bool AllowDrop { get { return _allowDrop; } set { _allowDrop = value; _tree.AllowDrop = value; } }
		/// <summary>Move: the tree moves its own dragged nodes on a drop. Copy: it leaves them alone
		/// and the DragDrop handler does the work.</summary>
		public eDropAction DropAction { get; set; }
	}

	/// <summary>The state of a drag over the tree, valid during DragOver and DragDrop.</summary>
	public class DragDropState
	{
		/// <summary>The node under the mouse, or null.</summary>
		public Node TargetNode { get; internal set; }
		/// <summary>The node that receives the drop as parent: TargetNode for Inside/Over, its parent
		/// (null at the top level) for Before/After.</summary>
		public Node RealTargetNode { get; internal set; }
		public eDropPosition Position { get; internal set; }
		/// <summary>True while a drag is over the tree.</summary>
		public bool IsDragging { get; internal set; }
	}

	public class StateImageSet
	{
		public Image GroupCollapsed { get; set; }
		public Image GroupExpanded { get; set; }
	}

	public class TreeColors
	{
		public TextColors Text { get; } = new TextColors();
		public AppearanceColors Appearance { get; } = new AppearanceColors();
	}
	public class TextColors
	{
		public Color Enabled { get; set; } = SystemColors.WindowText;
		public Color Disabled { get; set; } = SystemColors.GrayText;
	}
	public class AppearanceColors
	{
		public Color TreeBorder { get; set; } = SystemColors.ControlDark;
	}

	public class TreeBackground
	{
		public ColorGradient Color { get; } = new ColorGradient(System.Drawing.Color.Empty, System.Drawing.Color.Empty);
		public Watermark Watermark { get; } = new Watermark();
	}
	public class Watermark
	{
		public int Opacity { get; set; }
	}

	/// <summary>Reads and writes a public field or property by name.</summary>
	internal static class MemberAccess
	{
		private static readonly Dictionary<string, MemberInfo> _cache = new Dictionary<string, MemberInfo>();

		private static MemberInfo Find(Type type, string name)
		{
			string key = type.FullName + "|" + name;
			lock (_cache)
			{
				if (_cache.TryGetValue(key, out MemberInfo mi)) return mi;
				mi = (MemberInfo)type.GetField(name, BindingFlags.Public | BindingFlags.Instance)
					?? type.GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
				_cache[key] = mi;
				return mi;
			}
		}

		internal static bool Has(object obj, string name) { return obj != null && !string.IsNullOrEmpty(name) && Find(obj.GetType(), name) != null; }

		internal static object Get(object obj, string name)
		{
			if (obj == null || string.IsNullOrEmpty(name)) return null;
			MemberInfo mi = Find(obj.GetType(), name);
			if (mi is FieldInfo f) return f.GetValue(obj);
			if (mi is PropertyInfo p && p.CanRead) return p.GetValue(obj, null);
			return null;
		}

		internal static bool Set(object obj, string name, object value)
		{
			if (obj == null || string.IsNullOrEmpty(name)) return false;
			MemberInfo mi = Find(obj.GetType(), name);
			Type t = mi is FieldInfo f0 ? f0.FieldType : mi is PropertyInfo p0 ? p0.PropertyType : null;
			if (t == null || (mi is PropertyInfo pp && !pp.CanWrite)) return false;
			Type target = Nullable.GetUnderlyingType(t) ?? t;
			if (value != null && !target.IsInstanceOfType(value)) value = Convert.ChangeType(value, target);
			if (mi is FieldInfo f) f.SetValue(obj, value); else ((PropertyInfo)mi).SetValue(obj, value, null);
			return true;
		}
	}
}

namespace ARMSoft.FlexibleTreeView.Themes
{
	public enum eVisualTheme { Default, Office2007 }

	public class ColorGradient
	{
		public ColorGradient() { }
		public ColorGradient(Color top, Color bottom) { Top = top; Bottom = bottom; }
		public Color Top { get; set; }
		public Color Bottom { get; set; }
	}
}

namespace ARMSoft.FlexibleTreeView.Column
{
	using ARMSoft.FlexibleTreeView.Themes;

	public class TreeColumn
	{
		private int _width = 100;
		private bool _visible = true;
		private SortOrder _sortOrder = SortOrder.None;
		private bool _sortable = true;
		internal FlexibleTreeView Tree;
		internal bool AutoGenerated;

		public TreeColumn() { Name = string.Empty; Text = string.Empty; }

		public int Id { get; set; }
		public string Name { get; set; }
		public string Text { get; set; }
		public ContentAlignment TextAlign { get; set; } = ContentAlignment.MiddleLeft;
		public int Width { get { return _width; } set { _width = Math.Max(0, value); if (Tree != null) Tree.OnNodesChanged(); } }
		public bool Visible { get { return _visible; } set { _visible = value; if (Tree != null) Tree.OnNodesChanged(); } }
		/// <summary>Display position; setting it moves the column.</summary>
		public int Index
		{
			get { return Tree == null ? -1 : Tree.Columns.IndexOf(this); }
			set { if (Tree != null) Tree.Columns.Move(this, value); }
		}
		/// <summary>The column takes the width of its widest visible content.</summary>
		public bool AutoSize { get; set; }
		/// <summary>Setting Ascending/Descending sorts the tree by this column (the others go to None);
		/// the tree then keeps sorting after data binding refreshes until FreezeSortResult.</summary>
		public SortOrder SortOrder
		{
			get { return _sortOrder; }
			set
			{
				if (_sortOrder == value) return;
				_sortOrder = value;
				if (Tree != null) Tree.OnColumnSortChanged(this);
			}
		}
		/// <summary>Switching it off clears SortOrder.</summary>
		public bool Sortable
		{
			get { return _sortable; }
			set { _sortable = value; if (!value) { _sortOrder = SortOrder.None; if (Tree != null) Tree.OnNodesChanged(); } }
		}
		public bool Dragable { get; set; } = true;
		public ColumnStyle Style { get; } = new ColumnStyle();

		internal void SetSortOrderSilently(SortOrder order) { _sortOrder = order; }
		internal void SetWidthSilently(int width) { _width = width; }
	}

	public class ColumnStyle
	{
		public ColorGradient NodesBackgroundColor { get; } = new ColorGradient(Color.Empty, Color.Empty);
	}

	public class TreeColumnCollection : IEnumerable<TreeColumn>
	{
		private readonly FlexibleTreeView _tree;
		private readonly List<TreeColumn> _list = new List<TreeColumn>();
		internal TreeColumnCollection(FlexibleTreeView tree) { _tree = tree; }

		public int Count { get { return _list.Count; } }
		public TreeColumn this[int index] { get { return _list[index]; } }
		/// <summary>By Name; null when absent.</summary>
		public TreeColumn this[string name] { get { return _list.Find(c => c.Name == name); } }
		public int IndexOf(TreeColumn c) { return _list.IndexOf(c); }

		public void Add(TreeColumn column)
		{
			column.Tree = _tree;
			_list.Add(column);
			_tree.OnNodesChanged();
		}

		public void Remove(TreeColumn column)
		{
			if (_list.Remove(column)) { column.Tree = null; _tree.OnNodesChanged(); }
		}

		internal void Move(TreeColumn column, int index)
		{
			if (!_list.Remove(column)) return;
			_list.Insert(Math.Max(0, Math.Min(index, _list.Count)), column);
			_tree.OnNodesChanged();
		}

		internal TreeColumn FindById(int id) { return _list.Find(c => c.Id == id); }

		public IEnumerator<TreeColumn> GetEnumerator() { return _list.GetEnumerator(); }
		IEnumerator IEnumerable.GetEnumerator() { return _list.GetEnumerator(); }
	}
}
