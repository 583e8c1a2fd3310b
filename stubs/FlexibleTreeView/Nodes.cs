// Stand-in for ARMSoft.FlexibleTreeView: the node model (Node, NodeCollection, NodeWithImage,
// NodeWithControl, ControlContainer, BindableNode, DragDropContent), written from the callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView.NodeControls;

namespace ARMSoft.FlexibleTreeView.Nodes
{
	public class Node
	{
		private string _text = string.Empty;
		private bool _expanded;
		private eCheckState _checkState = eCheckState.Unchecked;
		private eCheckType _checkType = eCheckType.None;
		internal Node _parent;
		internal FlexibleTreeView _ownerTree; // set on the invisible root only
		internal readonly NodeCollection _nodes;

		public Node() { _nodes = new NodeCollection(this); }
		public Node(string pText) : this() { _text = pText ?? string.Empty; }

		public virtual string Text
		{
			get { return _text; }
			set { _text = value ?? string.Empty; Changed(); }
		}

		public object Tag { get; set; }

		/// <summary>Children; never null.</summary>
		public NodeCollection Nodes { get { return _nodes; } }

		/// <summary>The parent node, or null for a top-level node (and for the root).</summary>
		public Node Parent { get { return (_parent == null || _parent._ownerTree != null) ? null : _parent; } }

		internal bool IsRoot { get { return _ownerTree != null; } }

		/// <summary>Position among its siblings; -1 when detached or for the root.</summary>
		public int Index { get { return _parent == null ? -1 : _parent._nodes.IndexOf(this); } }

		/// <summary>0 for top-level nodes, -1 for the root.</summary>
		public int Level
		{
			get
			{
				int level = -1;
				for (Node n = this; n != null && !n.IsRoot; n = n._parent) level++;
				return level;
			}
		}

		public FlexibleTreeView Treeview
		{
			get
			{
				Node n = this;
				while (n._parent != null) n = n._parent;
				return n._ownerTree;
			}
		}

		public bool IsAttached { get { return Treeview != null; } }

		public bool HasChildren { get { return _nodes.Count > 0; } }
		public int ChildrenCount { get { return _nodes.Count; } }

		/// <summary>When true the node shows a plus sign and raises NodeExpanding on expansion so that
		/// the handler can fill it.</summary>
		public bool LoadOnDemand { get; set; }

		public bool Expanded
		{
			get { return _expanded; }
			set
			{
				if (_expanded == value) return;
				FlexibleTreeView tree = Treeview;
				if (!value && tree != null && tree.Options.Node.AlwaysExpanded) return;
				if (value && tree != null) tree.RaiseNodeExpanding(this);
				_expanded = value;
				Changed();
			}
		}

		/// <summary>Descendants in pre-order.</summary>
		public IEnumerable<Node> AllNodes
		{
			get
			{
				foreach (Node child in _nodes.ToArray())
				{
					yield return child;
					foreach (Node n in child.AllNodes) yield return n;
				}
			}
		}

		/// <summary>Ancestors from the parent up to the top-level node (the root excluded).</summary>
		public IEnumerable<Node> AllParentNodes
		{
			get { for (Node n = Parent; n != null; n = n.Parent) yield return n; }
		}

		/// <summary>The texts from the top-level node down, joined with the directory separator.</summary>
		public string Path
		{
			get
			{
				string path = Text;
				for (Node n = Parent; n != null; n = n.Parent)
					path = n.Text + System.IO.Path.DirectorySeparatorChar + path;
				return path;
			}
		}

		public bool IsSelected { get { FlexibleTreeView t = Treeview; return t != null && t.IsNodeSelected(this); } }
		public bool IsHot { get { FlexibleTreeView t = Treeview; return t != null && t.HotNode == this; } }

		public eCheckType CheckType { get { return _checkType; } set { _checkType = value; Changed(); } }
		public eCheckState CheckState { get { return _checkState; } set { _checkState = value; Changed(); } }

		/// <summary>Selects only this node and focuses it.</summary>
		public void Select() { Select(true); }

		/// <summary>Selects and focuses this node; pClearOthers false keeps the other selected nodes.</summary>
		public void Select(bool pClearOthers)
		{
			FlexibleTreeView t = Treeview;
			if (t != null && !IsRoot) t.SelectNodeCore(this, pClearOthers);
		}

		/// <summary>Makes this node the focused one (selecting only it unless it is already selected).</summary>
		public void Focus()
		{
			FlexibleTreeView t = Treeview;
			if (t != null && !IsRoot) t.SelectNodeCore(this, !IsSelected);
		}

		/// <summary>Expands the ancestors and scrolls the node into view.</summary>
		public void EnsureVisible()
		{
			for (Node n = Parent; n != null; n = n.Parent) n.Expanded = true;
			FlexibleTreeView t = Treeview;
			if (t != null) t.ScrollIntoView(this);
		}

		/// <summary>Expands this node and all its descendants.</summary>
		public void FullExpand()
		{
			Expanded = true;
			foreach (Node n in _nodes.ToArray()) n.FullExpand();
		}

		public void Detach() { Detach(true); }

		/// <summary>Removes the node from its parent. pSelectNeighbour selects the next (or previous, or
		/// parent) node when this one was selected. In bidirectional data binding the bound objects
		/// of the node and its descendants leave the data source.</summary>
		public void Detach(bool pSelectNeighbour)
		{
			if (_parent == null) return;
			FlexibleTreeView t = Treeview;
			Node neighbour = null;
			if (t != null && pSelectNeighbour && IsSelected)
			{
				int i = Index;
				neighbour = i + 1 < _parent._nodes.Count ? _parent._nodes[i + 1]
					: i > 0 ? _parent._nodes[i - 1] : Parent;
			}
			if (t != null) t.OnNodeDetaching(this, true);
			_parent._nodes.RemoveCore(this);
			if (neighbour != null) neighbour.Select();
		}

		/// <summary>Adds the node as the last child of pParent (detaching it first when attached
		/// elsewhere). In bidirectional data binding the parent field of the bound object follows.</summary>
		public void AttachTo(Node pParent)
		{
			if (pParent == null) throw new ArgumentNullException("pParent");
			if (_parent != null) _parent._nodes.RemoveCore(this);
			pParent._nodes.Add(this);
			FlexibleTreeView t = Treeview;
			if (t != null) t.OnNodeMoved(this, null);
		}

		/// <summary>Sorts the children (recursively) by the tree's sort column, or by Text when no
		/// column is sorted.</summary>
		public void Sort(SortOrder pOrder)
		{
			FlexibleTreeView t = Treeview;
			if (t != null) t.SortChildren(this, pOrder, true, null);
			else _nodes.SortCore(Comparer<Node>.Create((a, b) =>
				(pOrder == SortOrder.Descending ? -1 : 1) * string.Compare(a.Text, b.Text, StringComparison.CurrentCultureIgnoreCase)), true);
		}

		/// <summary>The first direct child of type T whose Text equals pText.</summary>
		public T FindChildNodeByText<T>(string pText, bool pIgnoreCase) where T : Node
		{
			StringComparison cmp = pIgnoreCase ? StringComparison.CurrentCultureIgnoreCase : StringComparison.CurrentCulture;
			foreach (Node n in _nodes)
			{
				T typed = n as T;
				if (typed != null && string.Equals(n.Text, pText, cmp)) return typed;
			}
			return null;
		}

		public override string ToString() { return Text; }

		internal void Changed()
		{
			FlexibleTreeView t = Treeview;
			if (t != null) t.OnNodeChanged(this);
		}

		internal void SetExpandedSilently(bool value) { _expanded = value; }
	}

	public class NodeCollection : IEnumerable<Node>
	{
		private readonly Node _owner;
		private readonly List<Node> _list = new List<Node>();

		internal NodeCollection(Node owner) { _owner = owner; }

		public int Count { get { return _list.Count; } }
		public Node this[int index] { get { return _list[index]; } }
		public int IndexOf(Node node) { return _list.IndexOf(node); }
		public bool Contains(Node node) { return _list.Contains(node); }

		public void Add(Node node) { Insert(_list.Count, node); }

		public void Insert(int index, Node node)
		{
			if (node._parent != null) node._parent._nodes.RemoveCore(node);
			_list.Insert(Math.Max(0, Math.Min(index, _list.Count)), node);
			node._parent = _owner;
			_owner.Changed();
		}

		public void Remove(Node node) { if (_list.Contains(node)) RemoveCore(node); }

		/// <summary>Removes every child (bound objects stay in the data source).</summary>
		public void Clear()
		{
			FlexibleTreeView t = _owner.Treeview;
			foreach (Node n in _list.ToArray())
			{
				if (t != null) t.OnNodeDetaching(n, false);
				n._parent = null;
			}
			_list.Clear();
			_owner.Changed();
		}

		internal void RemoveCore(Node node)
		{
			FlexibleTreeView t = _owner.Treeview;
			if (t != null) t.OnNodeDetaching(node, false);
			_list.Remove(node);
			node._parent = null;
			_owner.Changed();
		}

		internal Node[] ToArray() { return _list.ToArray(); }

		internal void SortCore(IComparer<Node> comparer, bool recursive)
		{
			// stable: keeps equal nodes in their order
			List<Node> sorted = new List<Node>(_list);
			Node[] arr = sorted.ToArray();
			int[] keys = new int[arr.Length];
			for (int i = 0; i < keys.Length; i++) keys[i] = i;
			Array.Sort(keys, (x, y) => { int c = comparer.Compare(arr[x], arr[y]); return c != 0 ? c : x.CompareTo(y); });
			_list.Clear();
			foreach (int k in keys) _list.Add(arr[k]);
			if (recursive) foreach (Node n in _list) n.Nodes.SortCore(comparer, true);
		}

		public IEnumerator<Node> GetEnumerator() { return _list.GetEnumerator(); }
		IEnumerator IEnumerable.GetEnumerator() { return _list.GetEnumerator(); }
	}

	public class NodeWithImage : Node
	{
		private Image _image;
		public NodeWithImage() { }
		public NodeWithImage(string pText, Bitmap pImage) : base(pText) { _image = pImage; }
		public Image Image { get { return _image; } set { _image = value; Changed(); } }
	}

	/// <summary>A node whose row shows a hosted control (Container.Control).</summary>
	public class NodeWithControl : Node
	{
		private readonly ControlContainer _container;
		public NodeWithControl() { _container = new ControlContainer(null); _container.Owner = this; }
		public NodeWithControl(string pText) : this() { Text = pText; }
		public ControlContainer Container { get { return _container; } }
	}

	/// <summary>Hosts a control: in a NodeWithControl row, or as popup content.</summary>
	public class ControlContainer
	{
		private static readonly Dictionary<Control, ControlContainer> _hosts = new Dictionary<Control, ControlContainer>();
		private Control _control;
		internal Node Owner;

		public ControlContainer(Control pControl) { Control = pControl; }

		public Control Control
		{
			get { return _control; }
			set
			{
				if (_control == value) return;
				Control old = _control;
				lock (_hosts)
				{
					if (old != null && _hosts.TryGetValue(old, out ControlContainer c) && c == this) _hosts.Remove(old);
					_control = value;
					if (value != null) _hosts[value] = this;
				}
				if (Owner != null)
				{
					FlexibleTreeView t = Owner.Treeview;
					if (t != null) t.OnHostedControlChanged(old);
					Owner.Changed();
				}
			}
		}

		public Size Size { get; set; }

		/// <summary>The node whose row hosts pControl, or null.</summary>
		public static Node GetControlNode(Control pControl)
		{
			if (pControl == null) return null;
			lock (_hosts)
			{
				return _hosts.TryGetValue(pControl, out ControlContainer c) ? c.Owner : null;
			}
		}
	}

	/// <summary>A hosted control that adapts to the width the tree offers.</summary>
	public interface IAttachableControl
	{
		void ProposePreferredSize(NodeControl pSender, Size pPreferredSize);
	}
}

namespace ARMSoft.FlexibleTreeView.Data.Nodes
{
	using ARMSoft.FlexibleTreeView.Nodes;

	/// <summary>A node built by data binding from one item of the data source.</summary>
	public class BindableNode : Node
	{
		internal BindableNode(object boundObject, object id) { BoundObject = boundObject; Id = id; }

		public object BoundObject { get; private set; }

		/// <summary>The item's key field value.</summary>
		public object Id { get; internal set; }

		/// <summary>The value of the first column's field.</summary>
		public override string Text
		{
			get
			{
				FlexibleTreeView t = Treeview;
				string field = t != null ? t.DataBinding.DisplayFieldName : null;
				if (field == null) return base.Text;
				object v = MemberAccess.Get(BoundObject, field);
				return v == null ? string.Empty : v.ToString();
			}
			set
			{
				FlexibleTreeView t = Treeview;
				string field = t != null ? t.DataBinding.DisplayFieldName : null;
				if (field != null && MemberAccess.Set(BoundObject, field, value)) Changed();
				else base.Text = value;
			}
		}
	}
}

namespace ARMSoft.FlexibleTreeView.Nodes.NodeProtection
{
	/// <summary>Namespace placeholder (imported by MultimediaExplorer's DiskManager, nothing used).</summary>
	internal static class NodeProtectionNamespace { }
}

namespace ARMSoft.FlexibleTreeView.Filter
{
	/// <summary>Namespace placeholder (imported by MultimediaExplorer's DiskManager, nothing used).</summary>
	internal static class FilterNamespace { }
}

namespace ARMSoft.FlexibleTreeView
{
	using ARMSoft.FlexibleTreeView.Nodes;

	/// <summary>The data of a node drag: GetData(typeof(DragDropContent)) returns it.</summary>
	public class DragDropContent : DataObject
	{
		public DragDropContent(FlexibleTreeView pTreeview, List<Node> pNodes)
		{
			Treeview = pTreeview;
			Nodes = pNodes;
			SetData(typeof(DragDropContent).FullName, this);
		}
		public FlexibleTreeView Treeview { get; private set; }
		public List<Node> Nodes { get; private set; }
	}
}
