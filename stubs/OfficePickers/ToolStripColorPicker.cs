// Stand-in for OfficePickers.ColorPicker (a toolbar colour picker): a split button that shows its
// image with the chosen colour in a bar below it; the button part applies the colour, the drop-down
// offers a set of colours and "More Colors..." (the colour dialog).
using System;
using System.Drawing;
using System.Windows.Forms;

namespace OfficePickers.ColorPicker
{
    public enum ToolStripColorPickerDisplayType
    {
        ImageAndColorBoxBelow
    }

    public class ToolStripColorPicker : ToolStripSplitButton
    {
        private static readonly Color[] Palette =
        {
            Color.Black, Color.White, Color.Gray, Color.Silver, Color.Maroon, Color.Red,
            Color.Olive, Color.Yellow, Color.Green, Color.Lime, Color.Teal, Color.Aqua,
            Color.Navy, Color.Blue, Color.Purple, Color.Fuchsia, Color.Orange, Color.Brown
        };

        private Color _color = Color.Black;

        public ToolStripColorPicker()
        {
            foreach (Color c in Palette)
            {
                var item = new ToolStripMenuItem(c.Name, Swatch(c)) { Tag = c };
                item.Click += delegate(object s, EventArgs e) { Color = (Color)((ToolStripItem)s).Tag; OnSelectedColorChanged(); };
                DropDownItems.Add(item);
            }
            DropDownItems.Add(new ToolStripSeparator());
            var more = new ToolStripMenuItem("More Colors...");
            more.Click += delegate
            {
                using (var dlg = new ColorDialog { Color = Color })
                {
                    if (dlg.ShowDialog() == DialogResult.OK) { Color = dlg.Color; OnSelectedColorChanged(); }
                }
            };
            DropDownItems.Add(more);
        }

        public event EventHandler SelectedColorChanged;
        public event EventHandler ButtonPortionClicked;

        public ToolStripColorPickerDisplayType ButtonDisplayStyle { get; set; }

        public Color Color
        {
            get { return _color; }
            set { _color = value; Invalidate(); }
        }

        private static Bitmap Swatch(Color c)
        {
            var bmp = new Bitmap(16, 16);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                using (var b = new SolidBrush(c)) g.FillRectangle(b, 1, 1, 14, 14);
                g.DrawRectangle(Pens.DimGray, 1, 1, 13, 13);
            }
            return bmp;
        }

        protected virtual void OnSelectedColorChanged()
        {
            EventHandler h = SelectedColorChanged;
            if (h != null) h(this, EventArgs.Empty);
        }

        protected override void OnButtonClick(EventArgs e)
        {
            base.OnButtonClick(e);
            EventHandler h = ButtonPortionClicked;
            if (h != null) h(this, EventArgs.Empty);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // The colour box below the image.
            Rectangle r = new Rectangle(0, 0, Width - DropDownButtonWidth, Height);
            using (var b = new SolidBrush(_color))
                e.Graphics.FillRectangle(b, r.Left + 3, r.Bottom - 6, Math.Max(r.Width - 6, 4), 4);
        }
    }
}
