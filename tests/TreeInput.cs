using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;

namespace TestInput
{
	/// <summary>Mouse, keys and drag and drop on a tree as Windows Forms delivers them: its protected
	/// On... methods, called by reflection.</summary>
	static class TreeInput
	{
		public static object Call(object o, string method, params object[] args)
		{
			return o.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(o, args);
		}

		static MouseEventArgs At(MouseButtons button, int clicks, Point p) { return new MouseEventArgs(button, clicks, p.X, p.Y, 0); }

		/// <summary>The node's row, where the mouse moving down the tree makes it hot.</summary>
		public static Rectangle Row(FlexibleTreeView tree, Node node)
		{
			int top = -1, y = 0;
			for (; y < tree.ClientSize.Height; y++)
			{
				Call(tree, "OnMouseMove", At(MouseButtons.None, 0, new Point(1, y)));
				if (node.IsHot) { if (top < 0) top = y; }
				else if (top >= 0) break;
			}
			return new Rectangle(0, top, tree.ClientSize.Width, y - top);
		}

		public static void MouseClick(FlexibleTreeView tree, MouseButtons button, Point p)
		{
			Call(tree, "OnMouseDown", At(button, 1, p));
			Call(tree, "OnMouseUp", At(button, 1, p));
		}

		public static void DoubleClick(FlexibleTreeView tree, Point p)
		{
			MouseClick(tree, MouseButtons.Left, p);
			Call(tree, "OnMouseDoubleClick", At(MouseButtons.Left, 2, p));
			Call(tree, "OnDoubleClick", EventArgs.Empty);
		}

		public static void Key(FlexibleTreeView tree, Keys keys)
		{
			Call(tree, "OnKeyDown", new KeyEventArgs(keys));
			Call(tree, "OnKeyUp", new KeyEventArgs(keys));
		}

		public static IDataObject DragData(FlexibleTreeView tree, params Node[] nodes)
		{
			return (IDataObject)Call(tree, "CreateDragDataObject", new List<Node>(nodes), DragDropEffects.Move | DragDropEffects.Copy);
		}

		/// <summary>Drags the data over the target's row (top edge: Before, bottom edge: After, else the
		/// middle) and drops it there unless the tree refuses it; returns the effect.</summary>
		public static DragDropEffects Drop(FlexibleTreeView tree, IDataObject data, Node target, eDropPosition position, DragDropEffects allowed)
		{
			Rectangle row = Row(tree, target);
			Point p = tree.PointToScreen(new Point(20, position == eDropPosition.Before ? row.Top : position == eDropPosition.After ? row.Bottom - 1 : row.Top + row.Height / 2));
			DragEventArgs over = new DragEventArgs(data, 0, p.X, p.Y, allowed, DragDropEffects.None);
			Call(tree, "OnDragOver", over);
			if (over.Effect == DragDropEffects.None) Call(tree, "OnDragLeave", EventArgs.Empty);
			else Call(tree, "OnDragDrop", new DragEventArgs(data, 0, p.X, p.Y, allowed, over.Effect));
			return over.Effect;
		}
	}
}
