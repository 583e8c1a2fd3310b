// Stand-in for shell32.dll (SHGetFileInfo) behind MultimediaExplorer's Shell32 class: the Windows
// shell can't be had, so the icon is drawn here from the name's extension (a page with a coloured
// band per file type) or, with FILE_ATTRIBUTE_DIRECTORY, a folder (open with SHGFI_OPENICON). Small
// icons are 16 pixels, large 32. The icon handle is Bitmap.GetHicon's, which the caller copies and
// then frees with DestroyIcon.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Runtime.InteropServices;

namespace MultimediaExplorer
{
	public class Shell32
	{
		public const int MAX_PATH = 256;

		[StructLayout(LayoutKind.Sequential)]
		public struct SHFILEINFO
		{
			public const int NAMESIZE = 80;
			public IntPtr hIcon;
			public int iIcon;
			public uint dwAttributes;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = MAX_PATH)]
			public string szDisplayName;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = NAMESIZE)]
			public string szTypeName;
		}

		public const uint SHGFI_ICON = 0x000000100;
		public const uint SHGFI_LINKOVERLAY = 0x000008000;
		public const uint SHGFI_LARGEICON = 0x000000000;
		public const uint SHGFI_SMALLICON = 0x000000001;
		public const uint SHGFI_OPENICON = 0x000000002;
		public const uint SHGFI_USEFILEATTRIBUTES = 0x000000010;
		public const uint FILE_ATTRIBUTE_DIRECTORY = 0x00000010;

		/// <summary>
		/// Unlike shell32's, this never reads the file system, whether or not
		/// SHGFI_USEFILEATTRIBUTES is set. It ignores cbFileInfo and leaves iIcon, dwAttributes and
		/// szTypeName untouched. It fills szDisplayName with the bare file name even though no
		/// display-name flag is asked for.
		/// </summary>
		public static IntPtr SHGetFileInfo(string pszPath, uint dwFileAttributes, ref SHFILEINFO psfi, uint cbFileInfo, uint uFlags)
		{
			bool folder = (dwFileAttributes & FILE_ATTRIBUTE_DIRECTORY) != 0;
			psfi.szDisplayName = pszPath == null ? string.Empty : Path.GetFileName(pszPath);
			if ((uFlags & SHGFI_ICON) == 0)
				return IntPtr.Zero;
			int size = (uFlags & SHGFI_SMALLICON) != 0 ? 16 : 32;
			using (Bitmap bmp = folder ? DrawFolder(size, (uFlags & SHGFI_OPENICON) != 0) : DrawPage(size, BandColor(Path.GetExtension(pszPath ?? string.Empty))))
			{
				if ((uFlags & SHGFI_LINKOVERLAY) != 0)
					DrawLinkArrow(bmp);
				psfi.hIcon = bmp.GetHicon();
			}
			// With an icon the result is always 1, not a meaningful value from the shell.
			return new IntPtr(1);
		}

		/// <summary>The band colour of a file type; Empty for a plain page.</summary>
		private static Color BandColor(string extension)
		{
			switch (extension.ToLowerInvariant())
			{
				case ".htm": case ".html": case ".xhtml": case ".css": case ".js": return Color.RoyalBlue;
				case ".bmp": case ".jpg": case ".jpeg": case ".png": case ".gif": case ".ico": case ".tif": case ".tiff": case ".svg": return Color.SeaGreen;
				case ".pdf": return Color.Firebrick;
				case ".zip": case ".rar": case ".7z": case ".gz": case ".tar": case ".cab": return Color.SaddleBrown;
				case ".doc": case ".docx": case ".xls": case ".xlsx": case ".ppt": case ".pptx": case ".rtf": case ".odt": return Color.Navy;
				case ".cs": case ".vb": case ".c": case ".cpp": case ".h": case ".java": case ".py": return Color.MediumPurple;
				case ".hhp": case ".hhc": case ".hhk": case ".chm": return Color.Teal;
				case ".txt": case ".xml": case ".ini": case ".log": case ".csv": return Color.Gray;
				case ".exe": case ".dll": case ".bat": case ".sh": return Color.DarkOrange;
				default: return Color.Empty;
			}
		}

		private static Bitmap DrawPage(int size, Color band)
		{
			Bitmap bmp = new Bitmap(size, size);
			float u = size / 16f;
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.SmoothingMode = SmoothingMode.AntiAlias;
				PointF[] page = { new PointF(2.5f * u, 0.5f * u), new PointF(9.5f * u, 0.5f * u), new PointF(13.5f * u, 4.5f * u),
				                  new PointF(13.5f * u, 15.5f * u), new PointF(2.5f * u, 15.5f * u) };
				g.FillPolygon(Brushes.White, page);
				using (Pen lines = new Pen(Color.Silver, u))
					for (float y = 6; y <= 9; y += 1.5f)
						g.DrawLine(lines, 4.5f * u, y * u, 11.5f * u, y * u);
				if (!band.IsEmpty)
					using (Brush b = new SolidBrush(band))
						g.FillRectangle(b, 2.5f * u, 10.5f * u, 11f * u, 5f * u);
				using (Pen border = new Pen(Color.DimGray, u))
				{
					g.DrawPolygon(border, page);
					g.DrawLines(border, new[] { new PointF(9.5f * u, 0.5f * u), new PointF(9.5f * u, 4.5f * u), new PointF(13.5f * u, 4.5f * u) });
				}
			}
			return bmp;
		}

		private static Bitmap DrawFolder(int size, bool open)
		{
			Bitmap bmp = new Bitmap(size, size);
			float u = size / 16f;
			using (Graphics g = Graphics.FromImage(bmp))
			using (Pen border = new Pen(Color.DarkGoldenrod, u))
			{
				g.SmoothingMode = SmoothingMode.AntiAlias;
				PointF[] back = { new PointF(0.5f * u, 2.5f * u), new PointF(5.5f * u, 2.5f * u), new PointF(7f * u, 4f * u),
				                  new PointF(14.5f * u, 4f * u), new PointF(14.5f * u, 13.5f * u), new PointF(0.5f * u, 13.5f * u) };
				g.FillPolygon(Brushes.Goldenrod, back);
				g.DrawPolygon(border, back);
				PointF[] front = open
					? new[] { new PointF(3f * u, 7f * u), new PointF(15.5f * u, 7f * u), new PointF(13f * u, 13.5f * u), new PointF(0.5f * u, 13.5f * u) }
					: new[] { new PointF(0.5f * u, 6f * u), new PointF(14.5f * u, 6f * u), new PointF(14.5f * u, 13.5f * u), new PointF(0.5f * u, 13.5f * u) };
				g.FillPolygon(Brushes.Gold, front);
				g.DrawPolygon(border, front);
			}
			return bmp;
		}

		private static void DrawLinkArrow(Bitmap bmp)
		{
			float u = bmp.Width / 16f;
			using (Graphics g = Graphics.FromImage(bmp))
			using (Pen p = new Pen(Color.Black, 1.5f * u))
			{
				g.FillRectangle(Brushes.White, 0, 9 * u, 7 * u, 7 * u);
				g.DrawRectangle(Pens.Black, 0, 9 * u, 6.5f * u, 6.5f * u);
				g.DrawLine(p, 1.5f * u, 14.5f * u, 5f * u, 11f * u);
				g.DrawLine(p, 3f * u, 11f * u, 5f * u, 11f * u);
				g.DrawLine(p, 5f * u, 11f * u, 5f * u, 13f * u);
			}
		}
	}
}
