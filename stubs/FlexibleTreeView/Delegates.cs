// Stand-in for ARMSoft.FlexibleTreeView: event delegates, event argument classes and enums, written
// from what HtmlHelpContentTree, MultimediaExplorer and CaptureViewerControl call.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView.NodeControls;
using ARMSoft.FlexibleTreeView.Nodes;

namespace ARMSoft.FlexibleTreeView
{
	public delegate void TreeEventHandler(FlexibleTreeView pTreeview);
	public delegate void TreeEventHandler<T>(FlexibleTreeView pTreeview, T pArgs);
	/// <summary>Returns true when the handler supplied pArgs.Value.</summary>
	public delegate bool NodeControlValueGetEventHandler(FlexibleTreeView pTreeview, NodeControlValueEventArgs pArgs);

	/// <summary>MouseDown is raised twice per press on a node: first with IsBeforeAction true (Handled
	/// skips the tree's own action and the second call), then with IsBeforeAction false; a press
	/// on empty space (Node null) raises only the second call. MouseDoubleClick is
	/// raised once, before the tree's own action (IsBeforeAction true; Handled skips the expand or
	/// collapse).</summary>
	public class MouseActionArgs : EventArgs
	{
		internal MouseActionArgs(MouseButtons button, Point location, Node node, bool before)
		{
			Button = button; Location = location; Node = node; IsBeforeAction = before;
		}
		public MouseButtons Button { get; private set; }
		public Point Location { get; private set; }
		public int X { get { return Location.X; } }
		public int Y { get { return Location.Y; } }
		/// <summary>The node under the mouse, or null over empty space.</summary>
		public Node Node { get; private set; }
		public bool IsBeforeAction { get; private set; }
		public bool Handled { get; set; }
	}

	/// <summary>Raised twice per key: before (Handled skips the tree's own action, e.g. F2 editing, and
	/// the second call) and after the tree's action.</summary>
	public class KeyEventArgsEx : EventArgs
	{
		internal KeyEventArgsEx(Keys keyData, bool before) { KeyData = keyData; IsBeforeAction = before; }
		public Keys KeyData { get; private set; }
		public bool IsBeforeAction { get; private set; }
		public bool Handled { get; set; }
	}

	public class HotNodeChangedEventArgs : EventArgs
	{
		internal HotNodeChangedEventArgs(Node node) { NewHotNode = node; }
		public Node NewHotNode { get; private set; }
	}

	public class DragStartingEventArgsEx : EventArgs
	{
		internal DragStartingEventArgsEx(List<Node> nodes) { Nodes = nodes; }
		public List<Node> Nodes { get; private set; }
		public bool Cancel { get; set; }
	}

	public class NodeExpandingEventArgs : EventArgs
	{
		internal NodeExpandingEventArgs(Node node) { Node = node; }
		public Node Node { get; private set; }
	}

	/// <summary>Sorting audit: Result NoChanges keeps the tree's own order; Less/Greater decide it
	/// (in ascending terms; the tree flips it for a descending sort).</summary>
	public class NodeCompareEventArgs : EventArgs
	{
		internal NodeCompareEventArgs(Node n1, Node n2, SortOrder order) { Node1 = n1; Node2 = n2; SortOrder = order; }
		public Node Node1 { get; private set; }
		public Node Node2 { get; private set; }
		public SortOrder SortOrder { get; private set; }
		public eCompareResult Result { get; set; }
	}

	public class NodeControlValueEventArgs : EventArgs
	{
		internal NodeControlValueEventArgs(Node node, NodeControl control) { Node = node; NodeControl = control; }
		public Node Node { get; private set; }
		public NodeControl NodeControl { get; private set; }
		public object Value { get; set; }
	}

	public class FormatValueEventArgs : EventArgs
	{
		internal FormatValueEventArgs(Node node, string field, object value, string formatted)
		{
			Node = node; FieldName = field; Value = value; FormattedValue = formatted;
		}
		public Node Node { get; private set; }
		public string FieldName { get; private set; }
		public object Value { get; private set; }
		/// <summary>Starts as the tree's own text for Value.</summary>
		public string FormattedValue { get; set; }
	}

	public class MeasureObjectEventArgs : EventArgs
	{
		internal MeasureObjectEventArgs(Node node, NodeControl control, DrawContext context)
		{
			Node = node; NodeControl = control; Context = context;
		}
		public Node Node { get; private set; }
		public NodeControl NodeControl { get; private set; }
		public DrawContext Context { get; private set; }
		/// <summary>Size of the custom area; Size.Empty means none.</summary>
		public Size Size { get; set; }
	}

	public class NodeControlDrawEventArgs : EventArgs
	{
		internal NodeControlDrawEventArgs(Node node, NodeControl control, DrawContext context)
		{
			Node = node; NodeControl = control; Context = context;
		}
		public Node Node { get; private set; }
		public NodeControl NodeControl { get; private set; }
		public DrawContext Context { get; private set; }
	}

	public class GroupNodeEventArgs : EventArgs
	{
		internal GroupNodeEventArgs(Node n1, Node n2) { Node1 = n1; Node2 = n2; }
		public Node Node1 { get; private set; }
		public Node Node2 { get; private set; }
		public bool IsNode1Group { get; set; }
		public bool IsNode2Group { get; set; }
	}

	public class PopupShowingEventArgs : EventArgs
	{
		internal PopupShowingEventArgs(Node node) { Node = node; }
		public Node Node { get; private set; }
		/// <summary>The control to show; null shows nothing.</summary>
		public ControlContainer PopupContent { get; set; }
		public Size PopupSize { get; set; }
	}

	/// <summary>Inside is 0, the value of an unset position (also reported with no target node).</summary>
	public enum eDropPosition { Inside = 0, Over, Before, After }
	public enum eNodeExpansionMode { None, Both, NeverCollapse, NeverExpand }
	public enum eColorGradient { Back, Selected, SelectedNoFocus, Hot, HotNoFocus }
	public enum eCheckState { Unchecked, Checked }
	public enum eCheckType { None, CheckBox }
	public enum eCompareResult { NoChanges, Less, Greater }
	public enum eDropAction { Move, Copy }
	public enum eHoverStyle { None, Background }
	public enum eNodeSelectionMode { Single, Multiple }
	public enum eObjectVisibility { StandardBoolean, Always, Never }
}
