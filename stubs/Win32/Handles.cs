// Stand-in for the handle tables of user32/gdi32: device contexts and bitmaps made by the User32
// and GDI32 stand-ins, and the screen rectangles of the WinForms windows their handles name.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Win32
{
    internal sealed class DeviceContext
    {
        public IntPtr Window;          // window DC: the window it draws; memory DC: zero
        public bool ClientArea;        // GetDC (client) or GetWindowDC (whole window)
        public IntPtr Selected;        // memory DC: the object selected into it
    }

    internal static class Handles
    {
        public static readonly IntPtr Desktop = new IntPtr(0x7F00_0001);
        public static readonly IntPtr StockBitmap = new IntPtr(0x7F00_0002);

        private static int _next = 0x7F00_1000;
        private static readonly Dictionary<IntPtr, DeviceContext> _dcs = new Dictionary<IntPtr, DeviceContext>();
        internal static readonly Dictionary<IntPtr, Bitmap> Bitmaps = new Dictionary<IntPtr, Bitmap>();
        internal static readonly Dictionary<IntPtr, object> Palettes = new Dictionary<IntPtr, object>();

        internal static IntPtr NewHandle()
        {
            return new IntPtr(System.Threading.Interlocked.Increment(ref _next));
        }

        public static IntPtr NewWindowDC(IntPtr hWnd, bool client)
        {
            if (hWnd != Desktop && Control.FromHandle(hWnd) == null) return IntPtr.Zero;
            IntPtr h = NewHandle();
            _dcs[h] = new DeviceContext { Window = hWnd, ClientArea = client };
            return h;
        }

        public static IntPtr NewMemoryDC()
        {
            IntPtr h = NewHandle();
            _dcs[h] = new DeviceContext { Selected = StockBitmap };
            return h;
        }

        public static DeviceContext DC(IntPtr h)
        {
            DeviceContext dc;
            return _dcs.TryGetValue(h, out dc) ? dc : null;
        }

        public static bool Release(IntPtr h)
        {
            return _dcs.Remove(h);
        }

        /// <summary>The outer rectangle of a window in screen coordinates.</summary>
        public static bool TryWindowBounds(IntPtr hWnd, out Rectangle bounds)
        {
            bounds = Rectangle.Empty;
            if (hWnd == Desktop) { bounds = Screen.PrimaryScreen.Bounds; return true; }
            Control c = Control.FromHandle(hWnd);
            if (c == null) return false;
            bounds = c.Parent != null ? c.Parent.RectangleToScreen(c.Bounds) : c.Bounds;
            return true;
        }

        /// <summary>The screen point where a device context's origin lies.</summary>
        public static Point Origin(DeviceContext dc)
        {
            if (dc.Window == Desktop) return Point.Empty;
            Control c = Control.FromHandle(dc.Window);
            if (c == null) return Point.Empty;
            if (dc.ClientArea) return c.PointToScreen(Point.Empty);
            Rectangle r;
            TryWindowBounds(dc.Window, out r);
            return r.Location;
        }
    }
}
