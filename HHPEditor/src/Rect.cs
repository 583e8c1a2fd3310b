using System.Windows.Forms;
using Hex_Converter;

namespace HHPEditor
{
    /// <summary>
    /// A value type: assigning a Rect copies its four coordinates, so changing a copy does not
    /// reach the original.
    /// </summary>
    public struct Rect
    {       
        int _left;
		int _top;
        int _right;
        int _bottom;

		/// <summary>
		/// x coordinate of the left side of the window.
		/// </summary>
		public int Left {
			get { return _left; }
			set { this._left = value; }
		}
			
		/// <summary>
		/// y coordinate of the top edge of the window.
		/// </summary>
		public int Top {
			get { return _top; }
			set { this._top = value; }
		}

        /// <summary>
        /// x Right coordinate of a window frame in HTML HELP.
        /// </summary>
        public int Right {
            get { return this._right; }
            set { this._right = value; }
		}

		/// <summary>
		/// y Bottom coordinate of a window frame in HTML Help.
		/// </summary>
		public int Bottom {
			get { return this._bottom; }
			set { this._bottom = value; }
		}
		
		/// <summary>
		/// Width is Right coordinate - Left coordinate.
		/// </summary>
		private int Width {
			get { return this.Right - this.Left; }
        }

        /// <summary>
        /// Height is Bottom coordinate - Top coordinate.
        /// </summary>
        private int Height {
            get { return this.Bottom - this.Top; }
            
        }
        
        public string ToString()
        {
            // Only Right is tested. A rect with Right 0 prints as an empty string whatever the
            // other sides hold, as a default Rect does. Left 10, Top 20, Right 300, Bottom 400
            // prints "[10,20,300,400]".
            if (this.Right != 0)
                return "[" + Left + "," + Top + "," + Right + "," + Bottom + "]";
            else
                return "";
        }
    }
	
	
}
