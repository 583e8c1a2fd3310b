// Stand-in for System.Drawing.Html.HtmlLabel: a control that shows its Text as HTML through an
// InitialContainer; with AutoSize its height follows the content at its width.
using System.ComponentModel;
using System.Windows.Forms;

namespace System.Drawing.Html
{
	public class HtmlLabel : Control
	{
		protected InitialContainer _htmlContainer;
		private bool _autoSize = true;

		public HtmlLabel()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer
				| ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
			_htmlContainer = new InitialContainer(string.Empty);
		}

		[Browsable(true), DefaultValue(true)]
		public override bool AutoSize { get { return _autoSize; } set { _autoSize = value; MeasureBounds(); } }

		/// <summary>The HTML shown; setting it parses it into a new container and measures it.</summary>
		public override string Text
		{
			get { return base.Text; }
			set
			{
				base.Text = value;
				_htmlContainer = new InitialContainer(value) { Font = Font, ForeColor = ForeColor };
				MeasureBounds();
				Invalidate();
			}
		}

		public InitialContainer HtmlContainer { get { return _htmlContainer; } }

		/// <summary>Shows an already parsed container for pText (no parsing).</summary>
		public void AttachContainer(InitialContainer pContainer, string pText)
		{
			base.Text = pText;
			_htmlContainer = pContainer;
			MeasureBounds();
			Invalidate();
		}

		/// <summary>Lays the container out at the control's width; with AutoSize the height follows.</summary>
		public virtual void MeasureBounds()
		{
			_htmlContainer.SetBounds(new Rectangle(0, 0, Width, Height));
			using (Graphics g = CreateGraphics())
				_htmlContainer.MeasureBounds(g);
			if (AutoSize) Height = (int)Math.Ceiling(_htmlContainer.Size.Height);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			using (Brush b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, ClientRectangle);
			_htmlContainer.Paint(e.Graphics, ForeColor);
			base.OnPaint(e);
		}
	}
}
