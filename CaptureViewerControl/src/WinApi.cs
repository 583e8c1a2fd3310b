/*
 * Imports the user32 GetFocus call, which returns the handle of the window that has keyboard
 * focus, or zero.
 */
using System;
using System.Runtime.InteropServices;

namespace CaptureViewerControl
{
	internal static class WinApi
	{
		[DllImport("user32.dll")]
		public static extern IntPtr GetFocus();
	}
}
