using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;

namespace TestInput
{
	/// <summary>
	/// Mouse, keyboard and drag and drop on a tree as Windows Forms delivers them: through the
	/// control's protected On… methods, called by reflection.
	/// </summary>
	static class TreeInput
	{
		const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;

		/// <summary>Calls a non-public method of the object (an On… method or a member the tree keeps to itself).</summary>
		public static object Call(object o, string method, params object[] args)
		{
			return o.GetType().GetMethod(method, Any).Invoke(o, args);
		}

		/// <summary>The node's row, found as the mouse finds it: moving down the tree, the node is hot there.</summary>
		public static Rectangle Row(FlexibleTreeView tree, Node node)
		{
			int top = -1, bottom = -1;
			for (int y = 0; y < tree.ClientSize.Height && (top < 0 || bottom == y - 1); y++)
			{
				Call(tree, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, 1, y, 0));
				if (node.IsHot) { if (top < 0) top = y; bottom = y; }
			}
			if (top < 0) throw new InvalidOperationException(node.Text + " is not shown");
			return Rectangle.FromLTRB(0, top, tree.ClientSize.Width, bottom + 1);
		}

		public static void MouseClick(FlexibleTreeView tree, MouseButtons button, Point p)
		{
			Call(tree, "OnMouseDown", new MouseEventArgs(button, 1, p.X, p.Y, 0));
			Call(tree, "OnMouseUp", new MouseEventArgs(button, 1, p.X, p.Y, 0));
		}

		public static void DoubleClick(FlexibleTreeView tree, Point p)
		{
			MouseClick(tree, MouseButtons.Left, p);
			Call(tree, "OnMouseDoubleClick", new MouseEventArgs(MouseButtons.Left, 2, p.X, p.Y, 0));
			Call(tree, "OnDoubleClick", EventArgs.Empty);
		}

		public static void Key(FlexibleTreeView tree, Keys keys)
		{
			Call(tree, "OnKeyDown", new KeyEventArgs(keys));
			Call(tree, "OnKeyUp", new KeyEventArgs(keys));
		}

		/// <summary>What a drag of these nodes out of the tree carries.</summary>
		public static IDataObject DragData(FlexibleTreeView tree, params Node[] nodes)
		{
			return (IDataObject)Call(tree, "CreateDragDataObject", new List<Node>(nodes), DragDropEffects.Move | DragDropEffects.Copy);
		}

		/// <summary>Drags the data over the target's row (its top edge for Before, its bottom edge for
		/// After, else its middle) and, unless the tree refuses it, drops it there. Returns the effect.</summary>
		public static DragDropEffects Drop(FlexibleTreeView tree, IDataObject data, Node target, eDropPosition position, DragDropEffects allowed)
		{
			Rectangle row = Row(tree, target);
			int y = position == eDropPosition.Before ? row.Top : position == eDropPosition.After ? row.Bottom - 1 : (row.Top + row.Bottom) / 2;
			Point at = tree.PointToScreen(new Point(row.Left + 20, y));
			DragEventArgs over = new DragEventArgs(data, 0, at.X, at.Y, allowed, DragDropEffects.None);
			Call(tree, "OnDragOver", over);
			if (over.Effect != DragDropEffects.None)
				Call(tree, "OnDragDrop", new DragEventArgs(data, 0, at.X, at.Y, allowed, over.Effect));
			else
				Call(tree, "OnDragLeave", EventArgs.Empty);
			return over.Effect;
		}
	}
}
