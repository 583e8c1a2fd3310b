/*
 * Lets the user resize the panel by dragging a 10-pixel grip drawn in its lower right corner. A
 * left press inside the grip starts sizing: it records the pointer's screen position and the
 * current size, and captures the mouse. Each move after that sets Size to the start size plus the
 * pointer's offset, kept at or above MinimumSize. Releasing the mouse ends sizing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MultimediaExplorer
{
	/// <summary>
	/// A panel the user resizes by dragging the size grip in its lower right corner. The new size
	/// is reported through SizeChanged.
	/// </summary>
	internal class SizeablePanel : Panel
	{
		private const int GripSize = 10;
		private bool _sizing;
		private Point _dragStart;
		private Size _startSize;

		public SizeablePanel()
		{
			// ResizeRedraw repaints the whole panel on every size change, so the grip is drawn
			// again at the new corner.
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
			MinimumSize = new Size(60, 40);
		}

		private Rectangle GripBounds
		{
			// A 200x100 client area gives a grip rectangle at (190, 90) that is 10 by 10.
			get { return new Rectangle(ClientSize.Width - GripSize, ClientSize.Height - GripSize, GripSize, GripSize); }
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			ControlPaint.DrawSizeGrip(e.Graphics, BackColor, GripBounds);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left && GripBounds.Contains(e.Location))
			{
				_sizing = true;
				_dragStart = PointToScreen(e.Location);
				_startSize = Size;
				Capture = true;
			}
			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			if (_sizing)
			{
				Point now = PointToScreen(e.Location);
				// Starting at 200 wide, a drag 30 pixels left gives 170, and a drag 160 pixels
				// left gives 40, which is raised to the minimum of 60.
				Size = new Size(Math.Max(MinimumSize.Width, _startSize.Width + now.X - _dragStart.X),
				                Math.Max(MinimumSize.Height, _startSize.Height + now.Y - _dragStart.Y));
			}
			Cursor = _sizing || GripBounds.Contains(e.Location) ? Cursors.SizeNWSE : Cursors.Default;
			base.OnMouseMove(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			// Any button's release ends sizing.
			_sizing = false;
			Capture = false;
			base.OnMouseUp(e);
		}
	}
}
