// Stand-in for user32.dll: the window functions the Access add-in calls, answered from the
// WinForms controls of this process. A window handle is a Control.Handle; a window's class name is
// its control class name ("MDIClient" for the MDI client area). Device contexts are handles into
// Handles, which GDI32 reads.
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace Win32
{
    public static class User32
    {
        public const int SPI_GETNONCLIENTMETRICS = 0x29;

        [StructLayout(LayoutKind.Sequential)]
        public struct RECT
        {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct NONCLIENTMETRICS
        {
            public int cbSize;
            public int iBorderWidth;
            public int iScrollWidth;
            public int iScrollHeight;
            public int iCaptionWidth;
            public int iCaptionHeight;
            public int iSMCaptionWidth;
            public int iSMCaptionHeight;
            public int iMenuWidth;
            public int iMenuHeight;
        }

        /// <summary>Fills the metrics from SystemInformation of this display.</summary>
        public static int SystemParametersInfo(int uiAction, int uiParam, ref NONCLIENTMETRICS pvParam, int fWinIni)
        {
            // Only SPI_GETNONCLIENTMETRICS is answered, and cbSize is neither checked nor needed
            // here; Windows handles many other actions and fails this one when cbSize does not
            // give the structure's size.
            if (uiAction != SPI_GETNONCLIENTMETRICS) return 0;
            pvParam.iBorderWidth = SystemInformation.BorderSize.Width;
            pvParam.iScrollWidth = SystemInformation.VerticalScrollBarWidth;
            pvParam.iScrollHeight = SystemInformation.HorizontalScrollBarHeight;
            pvParam.iCaptionWidth = SystemInformation.CaptionButtonSize.Width;
            pvParam.iCaptionHeight = SystemInformation.CaptionHeight;
            pvParam.iSMCaptionWidth = SystemInformation.ToolWindowCaptionButtonSize.Width;
            pvParam.iSMCaptionHeight = SystemInformation.ToolWindowCaptionHeight;
            pvParam.iMenuWidth = SystemInformation.MenuButtonSize.Width;
            pvParam.iMenuHeight = SystemInformation.MenuHeight;
            return 1;
        }

        public static int GetWindowRect(IntPtr hWnd, ref RECT lpRect)
        {
            Rectangle r;
            if (!Handles.TryWindowBounds(hWnd, out r)) return 0;
            lpRect.Left = r.Left; lpRect.Top = r.Top; lpRect.Right = r.Right; lpRect.Bottom = r.Bottom;
            return 1;
        }

        public static int GetWindowRect(int hWnd, ref RECT lpRect)
        {
            return GetWindowRect(new IntPtr(hWnd), ref lpRect);
        }

        /// <summary>The window's outer rectangle in screen coordinates.</summary>
        public static Rectangle GetWindowRectangle(IntPtr hWnd)
        {
            Rectangle r;
            Handles.TryWindowBounds(hWnd, out r);
            return r;
        }

        /// <summary>The client rectangle: origin 0,0 and the client size.</summary>
        public static Rectangle GetClientRectangle(IntPtr hWnd)
        {
            if (hWnd == Handles.Desktop) return new Rectangle(Point.Empty, Screen.PrimaryScreen.Bounds.Size);
            Control c = Control.FromHandle(hWnd);
            return c == null ? Rectangle.Empty : new Rectangle(Point.Empty, c.ClientSize);
        }

        /// <summary>The first child of hwndParent after hwndChildAfter whose class name and text fit
        /// (null matches any); a zero parent searches the top-level forms.</summary>
        public static int FindWindowEx(int hwndParent, int hwndChildAfter, string lpszClass, string lpszWindow)
        {
            return FindWindowEx(new IntPtr(hwndParent), new IntPtr(hwndChildAfter), lpszClass, lpszWindow).ToInt32();
        }

        public static IntPtr FindWindowEx(IntPtr hwndParent, IntPtr hwndChildAfter, string lpszClass, string lpszWindow)
        {
            System.Collections.IEnumerable children;
            // A zero parent searches only the open forms of this process, while Windows searches
            // every top-level window on the desktop.
            if (hwndParent == IntPtr.Zero)
                children = Application.OpenForms;
            else
            {
                Control parent = Control.FromHandle(hwndParent);
                if (parent == null) return IntPtr.Zero;
                children = parent.Controls;
            }
            bool started = hwndChildAfter == IntPtr.Zero;
            foreach (Control c in children)
            {
                if (!started) { started = c.IsHandleCreated && c.Handle == hwndChildAfter; continue; }
                if (lpszClass != null && !string.Equals(ClassNameOf(c), lpszClass, StringComparison.OrdinalIgnoreCase)) continue;
                if (lpszWindow != null && c.Text != lpszWindow) continue;
                return c.Handle;
            }
            return IntPtr.Zero;
        }

        /// <summary>GW_HWNDFIRST 0, GW_HWNDLAST 1, GW_HWNDNEXT 2, GW_HWNDPREV 3, GW_OWNER 4, GW_CHILD 5;
        /// siblings in z-order (the order of the parent's Controls).</summary>
        public static IntPtr GetWindow(IntPtr hWnd, int uCmd)
        {
            Control c = Control.FromHandle(hWnd);
            if (c == null) return IntPtr.Zero;
            if (uCmd == 5) return c.Controls.Count > 0 ? c.Controls[0].Handle : IntPtr.Zero;
            if (uCmd == 4) { Form f = c as Form; return f != null && f.Owner != null ? f.Owner.Handle : IntPtr.Zero; }
            // A control without a parent, such as a top-level form, gets zero for the sibling
            // commands here; Windows walks the other top-level windows instead.
            if (c.Parent == null) return IntPtr.Zero;
            Control.ControlCollection siblings = c.Parent.Controls;
            int i = siblings.IndexOf(c);
            int j;
            switch (uCmd)
            {
                case 0: j = 0; break;
                case 1: j = siblings.Count - 1; break;
                case 2: j = i + 1; break;
                case 3: j = i - 1; break;
                default: return IntPtr.Zero;
            }
            return j >= 0 && j < siblings.Count ? siblings[j].Handle : IntPtr.Zero;
        }

        public static int GetClassName(IntPtr hWnd, StringBuilder lpClassName, int nMaxCount)
        {
            Control c = Control.FromHandle(hWnd);
            string name = c == null ? string.Empty : ClassNameOf(c);
            if (name.Length >= nMaxCount) name = name.Substring(0, Math.Max(0, nMaxCount - 1));
            lpClassName.Length = 0;
            lpClassName.Append(name);
            return name.Length;
        }

        private static string ClassNameOf(Control c)
        {
            if (c is MdiClient) return "MDIClient";
            return c.GetType().Name;
        }

        /// <summary>Gives the window the focus and returns the window that had it.</summary>
        public static IntPtr SetFocus(IntPtr hWnd)
        {
            // The handle returned is the active form's, whereas Windows returns the window that
            // had the keyboard focus, which may be a control inside a form.
            Form active = Form.ActiveForm;
            IntPtr previous = active != null ? active.Handle : IntPtr.Zero;
            Control c = Control.FromHandle(hWnd);
            if (c == null) return IntPtr.Zero;
            Form f = c as Form;
            if (f != null) f.Activate(); else c.Focus();
            return previous;
        }

        public static IntPtr GetDesktopWindow()
        {
            return Handles.Desktop;
        }

        public static IntPtr GetForegroundWindow()
        {
            Form active = Form.ActiveForm;
            // An active MDI child is returned here; Windows gives the top-level window, that is,
            // the MDI parent form.
            if (active != null && active.ActiveMdiChild != null) active = active.ActiveMdiChild;
            return active != null ? active.Handle : IntPtr.Zero;
        }

        /// <summary>A device context for the client area of the window.</summary>
        public static IntPtr GetDC(IntPtr hWnd)
        {
            return Handles.NewWindowDC(hWnd, true);
        }

        /// <summary>A device context for the whole window, title bar and borders included.</summary>
        public static IntPtr GetWindowDC(IntPtr hWnd)
        {
            return Handles.NewWindowDC(hWnd, false);
        }

        public static int ReleaseDC(IntPtr hWnd, IntPtr hDC)
        {
            return Handles.Release(hDC) ? 1 : 0;
        }
    }
}
