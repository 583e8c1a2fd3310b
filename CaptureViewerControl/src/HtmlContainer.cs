/*
 * Scrollable host for an HTML label that is too tall to show in full. It paints with its tree
 * node's state color, ignores assigned back colors, and follows the width that the tree proposes.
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
	internal class HtmlContainer : ScrollableControl , IAttachableControl
	{

		public override Color BackColor
		{
			get 
			{
				Node htmlNode = (Node)ControlContainer.GetControlNode(this);
				if (htmlNode != null)
				{
					return HtmlControl.GetNodeBackColor(htmlNode);
				}
				return base.BackColor;
			}
			set
			{
			}
		}

		public void ProposePreferredSize(NodeControl pSender, Size pPreferredSize)
		{
			// The 6-pixel margin is clamped at zero, so a very narrow proposal cannot give a
			// negative width.
			this.Width = Math.Max(0, pPreferredSize.Width - 6);
		}
	}
}
