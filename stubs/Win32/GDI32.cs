// Stand-in for gdi32.dll: memory device contexts and bitmaps, and BitBlt copying the pixels that
// a window shows on the screen (Graphics.CopyFromScreen) into the bitmap selected in a memory DC.
// A bitmap leaves its DC (SelectObject putting the old object back) as the handle that
// Bitmap.GetHbitmap gives, which Bitmap.FromHbitmap takes.
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Win32
{
    public static class GDI32
    {
        [StructLayout(LayoutKind.Sequential)]
        public struct PALETTEENTRY
        {
            public byte peRed;
            public byte peGreen;
            public byte peBlue;
            public byte peFlags;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct LOGPALETTE
        {
            public short palVersion;
            public short palNumEntries;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
            public PALETTEENTRY[] palPalEntry;

            public void Initialize()
            {
                palPalEntry = new PALETTEENTRY[256];
            }
        }

        public static IntPtr CreateCompatibleDC(IntPtr hdc)
        {
            return Handles.NewMemoryDC();
        }

        public static IntPtr CreateCompatibleBitmap(IntPtr hdc, int nWidth, int nHeight)
        {
            if (nWidth <= 0 || nHeight <= 0) return IntPtr.Zero;
            IntPtr h = Handles.NewHandle();
            Handles.Bitmaps[h] = new Bitmap(nWidth, nHeight);
            return h;
        }

        /// <summary>Selects a bitmap into a memory DC and returns the object selected before.</summary>
        public static IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj)
        {
            DeviceContext dc = Handles.DC(hdc);
            if (dc == null) return IntPtr.Zero;
            IntPtr previous = dc.Selected;
            dc.Selected = hgdiobj;
            Bitmap bmp;
            if (Handles.Bitmaps.TryGetValue(previous, out bmp))
            {
                Handles.Bitmaps.Remove(previous);
                IntPtr hbitmap = bmp.GetHbitmap();
                bmp.Dispose();
                return hbitmap;
            }
            return previous;
        }

        /// <summary>RASTERCAPS (38) and SIZEPALETTE (104), the two the add-in asks for, are 0:
        /// the screen has no palette.</summary>
        public static int GetDeviceCaps(IntPtr hdc, int nIndex)
        {
            return 0;
        }

        public static int GetSystemPaletteEntries(IntPtr hdc, int iStartIndex, int nEntries, ref PALETTEENTRY lppe)
        {
            return 0;
        }

        public static IntPtr CreatePalette(ref LOGPALETTE lplgpl)
        {
            IntPtr h = Handles.NewHandle();
            Handles.Palettes[h] = lplgpl;
            return h;
        }

        public static IntPtr SelectPalette(IntPtr hdc, IntPtr hpal, int bForceBackground)
        {
            return IntPtr.Zero;
        }

        public static int RealizePalette(IntPtr hdc)
        {
            return 0;
        }

        /// <summary>Copies a rectangle of what the source DC's window shows into the bitmap
        /// selected in the destination DC.</summary>
        public static bool BitBlt(IntPtr hdcDest, int nXDest, int nYDest, int nWidth, int nHeight, IntPtr hdcSrc, int nXSrc, int nYSrc, int dwRop)
        {
            DeviceContext dest = Handles.DC(hdcDest);
            DeviceContext src = Handles.DC(hdcSrc);
            Bitmap bmp;
            if (dest == null || src == null || !Handles.Bitmaps.TryGetValue(dest.Selected, out bmp)) return false;
            Control window = Control.FromHandle(src.Window);
            if (window != null) window.Update();
            Point origin = Handles.Origin(src);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.CopyFromScreen(origin.X + nXSrc, origin.Y + nYSrc, nXDest, nYDest, new Size(nWidth, nHeight));
            }
            return true;
        }

        public static bool DeleteDC(IntPtr hdc)
        {
            return Handles.Release(hdc);
        }

        /// <summary>Deletes a bitmap that a DC gave back: the GDI+ image that GetHbitmap made.</summary>
        public static bool DeleteObject(IntPtr hObject)
        {
            return GdipDisposeImage(hObject) == 0;
        }

        [DllImport("gdiplus")]
        private static extern int GdipDisposeImage(IntPtr image);
    }
}
