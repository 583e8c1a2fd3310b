/*
 * HTML label that lays itself out to the width offered by its tree node and paints its background
 * in that node's state color. A width proposal triggers remeasurement only when the width changes.
 * The background comes from the owning node or, when the label sits inside a wrapping container,
 * from that container's node, blending a selected or hot color over the tree's back color.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.NodeControls;
using System.Drawing.Html;
using ARMSoft.FlexibleTreeView.Nodes;
using ARMSoft.FlexibleTreeView.Themes;

namespace CaptureViewerControl
{
	internal class HtmlControl : HtmlLabel, IAttachableControl
	{
		public string XmlText;
		/// <summary>
		/// Width used for measuring; it stays 1 until the first proposal arrives.
		/// </summary>
		private int _preferredWidth = 1;

		public override Color BackColor
		{
			get 
			{				
				Node htmlNode = (Node)ControlContainer.GetControlNode(this);
				if(htmlNode==null)
				{
					if (this.Parent==null)
					    return base.BackColor;
					htmlNode = ControlContainer.GetControlNode(this.Parent);
				}
				if (htmlNode != null)
				{
					return GetNodeBackColor(htmlNode);
				}
				return base.BackColor;
			}
			set 
			{
			}
		}

		public override void MeasureBounds()
		{
			// Measuring starts from a box at the proposed width and height 1; with AutoSize, the
			// container's MaximumSize, seeded from that box, is read back after measuring as the
			// control size.
			_htmlContainer.SetBounds(new Rectangle(0, 0, _preferredWidth, 1));
			if (AutoSize)
				_htmlContainer.MaximumSize = _htmlContainer.Size;

			using (Graphics g = this.CreateGraphics())
			{
				_htmlContainer.MeasureBounds(g);
			}

			if (AutoSize)
				Size = Size.Round(_htmlContainer.MaximumSize);
		}

		public void ProposePreferredSize(NodeControl pSender, Size pPreferredSize)
		{
			// Leaves room for a vertical scroll bar plus 6 pixels; a 300-pixel proposal with a
			// 17-pixel scroll bar gives 277.
			int newSize = Math.Max(0, pPreferredSize.Width - SystemInformation.VerticalScrollBarWidth - 6);
			if (_preferredWidth != newSize)
			{
				_preferredWidth = newSize;
				MeasureBounds();
			}
		}

		public static Color GetNodeBackColor(Node node)
		{
			if (node == null || node.IsAttached == false)
				return Color.Transparent;
			FlexibleTreeView tree = node.Treeview;
			ColorGradient colors = tree.GetColorGradient(eColorGradient.Back);
			eColorGradient colorTag;
			// Selected nodes use the selected gradient, and hot or drop-target nodes use the hot
			// one, each with a no-focus variant; any other node gets the plain back color.
			if (node.IsSelected)
				colorTag = (IsTreeFocused(tree))
					               ? eColorGradient.Selected
					               : eColorGradient.SelectedNoFocus;
			else if (node.IsHot || tree.DragDropState.IsDragging && tree.DragDropState.TargetNode == node)
				colorTag = (IsTreeFocused(tree))
					               ? eColorGradient.Hot
					               : eColorGradient.HotNoFocus;
			else
				return colors.Top;

			ColorGradient overColor = tree.GetColorGradient(colorTag);
			return MixColors(colors.Top, overColor.Top);
		}

		private static bool IsTreeFocused(FlexibleTreeView tree)
		{
			if (tree.Focused)
				return true;
			// The tree counts as focused when any descendant window holds focus, so the walk goes
			// up through the parents of the focused window.
			IntPtr handle = WinApi.GetFocus();
			if (handle != IntPtr.Zero)
			{
				for (Control c = Control.FromHandle(handle); c != null; c = c.Parent)
					if (c == tree)
						return true;
			}
			return false;
		}


		public static Color MixColors(Color under, Color over)
		{
			if (over.A == 255)
				return over;
			// The result is opaque; with over at A=128 the weight is about 0.5, so red 200 under
			// and red 0 over gives 99.
			float alpha = ((float) over.A)/((float) 255);
			float aplha2 = 1F - alpha;
			return Color.FromArgb(
				255, (int) (under.R*aplha2 + over.R*alpha), (int) (under.G*aplha2 + over.G*alpha),
				(int) (under.B*aplha2 + over.B*alpha));
		}
	}
}
