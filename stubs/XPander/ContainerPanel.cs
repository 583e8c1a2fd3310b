// Stand-in for ARMSoft.Controls.XPander.ContainerPanel: a panel with an optional caption bar (image and
// Text), a gradient background and a border, with the members MultimediaExplorer sets.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace ARMSoft.Controls.XPander
{
	public enum ColorScheme { Professional, Custom }
	public enum PanelStyle { Default, Office2007 }

	/// <summary>The colours used when ColorScheme is Custom.</summary>
	public class PanelColors
	{
		public Color BorderColor { get; set; } = SystemColors.ControlDark;
		public Color CaptionCloseIcon { get; set; } = SystemColors.ControlText;
		public Color CaptionExpandIcon { get; set; } = SystemColors.ControlText;
		public Color CaptionGradientBegin { get; set; } = SystemColors.ControlLightLight;
		public Color CaptionGradientEnd { get; set; } = SystemColors.ControlDark;
		public Color CaptionGradientMiddle { get; set; } = SystemColors.Control;
		public Color CaptionSelectedGradientBegin { get; set; } = SystemColors.Info;
		public Color CaptionSelectedGradientEnd { get; set; } = SystemColors.Info;
		public Color CaptionText { get; set; } = SystemColors.ControlText;
		public Color CollapsedCaptionText { get; set; } = SystemColors.ControlText;
		public Color ContentGradientBegin { get; set; } = SystemColors.Control;
		public Color ContentGradientEnd { get; set; } = SystemColors.Control;
		public Color InnerBorderColor { get; set; } = SystemColors.Window;
	}

	public class ContainerPanel : Panel
	{
		private Font _captionFont;
		private int _captionHeight = 25;
		private bool _showCaptionBar = true;
		private Image _image;

		public ContainerPanel()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer
				| ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
			UpdatePadding();
		}

		public Splitter AssociatedSplitter { get; set; }
		public Font CaptionFont { get { return _captionFont ?? Font; } set { _captionFont = value; Invalidate(); } }
		public int CaptionHeight { get { return _captionHeight; } set { _captionHeight = Math.Max(0, value); UpdatePadding(); } }
		public ColorScheme ColorScheme { get; set; }
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public PanelColors CustomColors { get; } = new PanelColors();
		public PanelStyle PanelStyle { get; set; }
		public bool ShowCaptionBar { get { return _showCaptionBar; } set { _showCaptionBar = value; UpdatePadding(); } }
		/// <summary>True: no content gradient (the parent shows through a transparent BackColor).</summary>
		public bool ShowTransparentBackground { get; set; }
		public Image Image { get { return _image; } set { _image = value; Invalidate(); } }
		public LinearGradientMode LinearGradientMode { get; set; } = LinearGradientMode.Vertical;
		public string ToolTipTextCloseIcon { get; set; }
		public string ToolTipTextExpandIconPanelCollapsed { get; set; }
		public string ToolTipTextExpandIconPanelExpanded { get; set; }

		[Browsable(true), EditorBrowsable(EditorBrowsableState.Always)]
		public override string Text { get { return base.Text; } set { base.Text = value; Invalidate(); } }

		private int CaptionArea { get { return _showCaptionBar ? _captionHeight : 0; } }

		private void UpdatePadding()
		{
			Padding = new Padding(1, CaptionArea + 1, 1, 1);
			Invalidate();
		}

		private PanelColors Colors
		{
			get { return ColorScheme == ColorScheme.Custom ? CustomColors : _default; }
		}
		private static readonly PanelColors _default = new PanelColors();

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			base.OnPaintBackground(e);
			Rectangle content = new Rectangle(0, CaptionArea, Width, Math.Max(1, Height - CaptionArea));
			if (!ShowTransparentBackground && content.Width > 0)
				using (Brush b = new LinearGradientBrush(content, Colors.ContentGradientBegin, Colors.ContentGradientEnd, LinearGradientMode))
					e.Graphics.FillRectangle(b, content);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			if (_showCaptionBar && _captionHeight > 0 && Width > 0)
			{
				Rectangle cap = new Rectangle(0, 0, Width, _captionHeight);
				using (LinearGradientBrush b = new LinearGradientBrush(cap, Colors.CaptionGradientBegin, Colors.CaptionGradientEnd, LinearGradientMode.Vertical))
				{
					ColorBlend blend = new ColorBlend(3);
					blend.Colors = new[] { Colors.CaptionGradientBegin, Colors.CaptionGradientMiddle, Colors.CaptionGradientEnd };
					blend.Positions = new[] { 0f, 0.5f, 1f };
					b.InterpolationColors = blend;
					g.FillRectangle(b, cap);
				}
				int x = 4;
				if (_image != null)
				{
					int ih = Math.Min(_image.Height, _captionHeight - 4);
					g.DrawImage(_image, new Rectangle(x, (_captionHeight - ih) / 2, ih * _image.Width / Math.Max(1, _image.Height), ih));
					x += ih + 4;
				}
				TextRenderer.DrawText(g, Text, CaptionFont, new Rectangle(x, 0, Width - x - 4, _captionHeight), Colors.CaptionText,
					TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
			}
			using (Pen p = new Pen(Colors.BorderColor)) g.DrawRectangle(p, 0, 0, Width - 1, Height - 1);
			base.OnPaint(e);
		}
	}
}
