// Stand-in for System.Drawing.Html.InitialContainer (an HTML renderer's root box): parses a small HTML
// subset (p, div, br, h1-h3, b/strong, i/em, ol/ul/li) into paragraphs of styled words, wraps them to
// the width of its bounds and paints them plainly.
using System.Collections.Generic;
using System.Net;
using System.Text.RegularExpressions;

namespace System.Drawing.Html
{
	public class InitialContainer
	{
		private sealed class Run { public string Text; public FontStyle Style; public float Scale; }
		private sealed class Block { public int Indent; public string Prefix = ""; public List<Run> Runs = new List<Run>(); }
		private sealed class Placed { public string Text; public Font Font; public PointF At; }

		private readonly List<Block> _blocks = new List<Block>();
		private readonly List<Placed> _placed = new List<Placed>();
		private RectangleF _bounds;

		public InitialContainer(string html) { Parse(html ?? string.Empty); }

		public Font Font { get; set; } = Control_DefaultFont();
		public Color ForeColor { get; set; } = Color.Black;

		public PointF Location { get { return _bounds.Location; } set { _bounds.Location = value; } }
		public SizeF Size { get { return _bounds.Size; } set { _bounds.Size = value; } }
		/// <summary>The width to wrap to (when not 0); MeasureBounds grows its height to the content.</summary>
		public SizeF MaximumSize { get; set; }

		public void SetBounds(Rectangle bounds) { _bounds = bounds; }

		/// <summary>Lays the text out in the bounds' width (MaximumSize.Width when set) and sets Size
		/// (and MaximumSize's height) to what the content needs.</summary>
		public void MeasureBounds(Graphics g)
		{
			_placed.Clear();
			float width = MaximumSize.Width > 0 ? MaximumSize.Width : _bounds.Width;
			float y = 0, maxRight = 0;
			foreach (Block b in _blocks)
			{
				float x = b.Indent, lineH = 0;
				if (b.Prefix.Length > 0)
				{
					Font f = Font;
					_placed.Add(new Placed { Text = b.Prefix, Font = f, At = new PointF(x, y) });
					x += g.MeasureString(b.Prefix, f, PointF.Empty, StringFormat.GenericTypographic).Width + 2;
					lineH = Math.Max(lineH, f.GetHeight(g));
				}
				float start = x;
				foreach (Run r in b.Runs)
				{
					Font f = GetFont(r);
					float space = g.MeasureString(" ", f, PointF.Empty, StringFormat.GenericTypographic).Width;
					foreach (string word in r.Text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
					{
						float w = g.MeasureString(word, f, PointF.Empty, StringFormat.GenericTypographic).Width;
						if (x > start && x + w > width) { y += lineH; x = start; lineH = 0; }
						_placed.Add(new Placed { Text = word, Font = f, At = new PointF(x, y) });
						x += w + space;
						maxRight = Math.Max(maxRight, x);
						lineH = Math.Max(lineH, f.GetHeight(g));
					}
				}
				y += lineH + (lineH > 0 ? 2 : 0);
			}
			float w2 = width > 0 ? width : maxRight;
			_bounds.Size = new SizeF(w2, Math.Max(1, y));
			if (!MaximumSize.IsEmpty && MaximumSize.Height < _bounds.Height) MaximumSize = new SizeF(MaximumSize.Width, _bounds.Height);
		}

		internal void Paint(Graphics g, Color color)
		{
			// Only the words are drawn, in one color; the backgrounds, borders, images and link
			// colors that the HTML Renderer paints are left out.
			using (Brush b = new SolidBrush(color))
				foreach (Placed p in _placed)
					g.DrawString(p.Text, p.Font, b, p.At.X + _bounds.X, p.At.Y + _bounds.Y, StringFormat.GenericTypographic);
		}

		private readonly Dictionary<string, Font> _fonts = new Dictionary<string, Font>();
		private Font GetFont(Run r)
		{
			string key = r.Style + "|" + r.Scale;
			if (!_fonts.TryGetValue(key, out Font f)) _fonts[key] = f = new Font(Font.FontFamily, Font.Size * r.Scale, r.Style);
			return f;
		}

		private static Font Control_DefaultFont() { return System.Windows.Forms.Control.DefaultFont; }

		private void Parse(string html)
		{
			Stack<int> listCounters = new Stack<int>(); // -1: unordered
			int bold = 0, italic = 0;
			float scale = 1f;
			Block current = null;
			Func<Block> block = () => { if (current == null) { current = new Block { Indent = listCounters.Count * 16 }; _blocks.Add(current); } return current; };
			foreach (Match m in Regex.Matches(html, @"<(/?)([a-zA-Z0-9]+)[^>]*>|[^<]+"))
			{
				if (!m.Groups[2].Success)
				{
					string text = Regex.Replace(WebUtility.HtmlDecode(m.Value), @"\s+", " ");
					if (text.Trim().Length == 0 && current == null) continue;
					FontStyle st = (bold > 0 ? FontStyle.Bold : FontStyle.Regular) | (italic > 0 ? FontStyle.Italic : FontStyle.Regular);
					block().Runs.Add(new Run { Text = text, Style = st, Scale = scale });
					continue;
				}
				bool close = m.Groups[1].Value == "/";
				string tag = m.Groups[2].Value.ToLowerInvariant();
				// Tags not named below, such as a, img, span or td, only pass their text on, and
				// attributes and CSS are ignored, while the HTML Renderer lays the page out as CSS
				// boxes and applies their style.
				switch (tag)
				{
					case "b": case "strong": case "th": bold += close ? -1 : 1; break;
					case "i": case "em": italic += close ? -1 : 1; break;
					case "h1": case "h2": case "h3":
						current = null;
						bold += close ? -1 : 1;
						scale = close ? 1f : tag == "h1" ? 1.6f : tag == "h2" ? 1.4f : 1.2f;
						break;
					case "ol": case "ul":
						current = null;
						if (close) { if (listCounters.Count > 0) listCounters.Pop(); }
						else listCounters.Push(tag == "ol" ? 0 : -1);
						break;
					case "li":
						current = null;
						if (!close)
						{
							Block b = block();
							b.Indent = Math.Max(0, listCounters.Count - 1) * 16 + 8;
							if (listCounters.Count > 0)
							{
								int n = listCounters.Pop();
								if (n >= 0) { n++; b.Prefix = n + "."; } else b.Prefix = "\u2022";
								listCounters.Push(n);
							}
						}
						break;
					case "p": case "div": case "br": case "tr": case "table": case "hr":
						current = null; break;
				}
				if (bold < 0) bold = 0;
				if (italic < 0) italic = 0;
			}
		}
	}
}
