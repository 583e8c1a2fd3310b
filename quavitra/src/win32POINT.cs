/*
 * Holds a pair of integer x and y coordinates, visible to COM.
 */
using System.Runtime.InteropServices;

namespace quavitra
{
	[ComVisible(true)]
	public struct win32POINT
	{
		public int x;
		public int y;
	}
}
