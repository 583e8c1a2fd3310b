/*
 * Converts between a hexadecimal string from an HHP project file and sets of boolean flags: one
 * class holds navigation pane styles and one holds toolbar buttons. Each constructor passes its
 * string to Read. Read turns the hex into a binary string with the Hex_Converter helpers, reverses
 * it, and sends each character, with its position counted from the least significant end, to a
 * private switch that sets the matching property. ToString works the other way: it joins the
 * properties from the highest position down to the lowest into a binary string and converts it
 * back to hex with Bin2Hex. Both directions use the same position numbering, except that Buttons
 * never reads position 0 and always writes it as zero.
 */
using System;

namespace HHPEditor
{
    /// <summary>
    /// Customized Navigation Window Styles, is a value equal to 4 bytes and are represented by a Hexadecimal value in
    /// the HHP file.  This class interprets the bits for you, allowing you to get/set the individual togglable window
    /// styles as boolean properties, reads the data in its natural HHP form and serializes your choices back into HHP form.
    /// </summary>
    public class NavigationPaneStyles
    {
        /// <summary>
        /// All properties start false, and Read sets only the positions present in s, so a short
        /// binary string leaves the higher flags false.
        /// </summary>
        public NavigationPaneStyles(string s)
        {
            Read(s);
        }


        /// <summary>
        /// Writes 29 binary digits, HasMargin first and HideShowNavPane last, so each property sits
        /// at the same position from the right that InterpretNavPaneBit reads it from.
        /// </summary>
        public string ToString()
        {
            // The first operand is turned into a string, so every later + concatenates text,
            // whatever type the converter returns.
            string res = Hex_Converter.HexConverter.InterpretBooleanAsBit(this.HasMargin).ToString() +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab9).ToString() +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab8) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab7) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab6) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab5) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab4) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab3) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab2) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseCustomTab1) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.AfterInitialCreationUserControlsWindow) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.AdvancedFTSUI) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.MSDNMenu) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.DontDisplayToolbar) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.OnlyDisplayNavigationWindow) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.PutCurrentHTMLTitleinTitleBar) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.IncludeFavoritesTab) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.IncludeHistoryTab) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.IncludeSearchTab) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.SendTrackingNotificationMessages) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.OnCurrentTopicChangesAutomaticallySyncContents) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.PostWM_QUITMessage) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.NoTextonToolbarButtons) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.UseTriPaneWindow) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.NoDefaultExtendedWindowStyles) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.NoDefaultWindowStyles) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.NoTitleBar) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.HelpWindowsOnTop) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.HideShowNavPane);
            // Only 29 digits go to Bin2Hex, so the three top bits of a 32-bit value are never
            // written as ones.
            return Hex_Converter.HexConverter.Bin2Hex(res);
        }

        /// <summary>
        /// Maps position i, counted from the least significant end, to one property. Positions 0 to
        /// 28 are mapped, and any other i is ignored because the switch has no default.
        /// </summary>
        private void InterpretNavPaneBit(int i, bool bit)
        {
            switch (i)
            {
                case 0: this.HideShowNavPane = bit;
                    break;
                case 1:
                    this.HelpWindowsOnTop = bit;
                    break;
                case 2:
                    this.NoTitleBar = bit;
                    break;
                case 3:
                    this.NoDefaultWindowStyles = bit;
                    break;
                case 4:
                    this.NoDefaultExtendedWindowStyles = bit;
                    break;
                case 5:
                    this.UseTriPaneWindow = bit;
                    break;
                case 6:
                    this.NoTextonToolbarButtons = bit;
                    break;
                case 7:
                    this.PostWM_QUITMessage = bit;
                    break;
                case 8:
                    this.OnCurrentTopicChangesAutomaticallySyncContents = bit;
                    break;
                case 9:
                    this.SendTrackingNotificationMessages = bit; 
                    break;
                case 10: 
                    this.IncludeSearchTab = bit;
                    break;
                case 11:
                    this.IncludeHistoryTab = bit;
                    break;
                case 12:
                    this.IncludeFavoritesTab = bit;
                    break;
                case 13:
                    this.PutCurrentHTMLTitleinTitleBar = bit;
                    break;
                case 14:
                    this.OnlyDisplayNavigationWindow = bit;
                    break;
                case 15:
                    this.DontDisplayToolbar = bit;
                    break;
                case 16:
                    this.MSDNMenu = bit;
                    break;
                case 17:
                    this.AdvancedFTSUI = bit;
                    break;
                case 18:
                    this.AfterInitialCreationUserControlsWindow = bit;
                    break;
                case 19:
                    this.UseCustomTab1 = bit;
                    break;
                case 20:
                    this.UseCustomTab2 = bit;
                    break;
                case 21:
                    this.UseCustomTab3 = bit;
                    break;
                case 22:
                    this.UseCustomTab4 = bit;
                    break;
                case 23:
                    this.UseCustomTab5 = bit;
                    break;
                case 24:
                    this.UseCustomTab6 = bit;
                    break;
                case 25:
                    this.UseCustomTab7 = bit;
                    break;
                case 26:
                    this.UseCustomTab8 = bit;
                    break;
                case 27:
                    this.UseCustomTab9 = bit;
                    break;
                // Position 28 is the highest mapped position, so bits above it are kept in no
                // property and ToString never writes them.
                case 28:
                    this.HasMargin = bit;
                    break;
            }
        }

        /// <summary>
        /// Applies every character of the converted string, so Hex2Bin must yield only characters
        /// that InterpretBitAsBoolean accepts.
        /// </summary>
        public void Read(string hex)
        {
            string bin = Hex_Converter.HexConverter.Hex2Bin(hex);

            int o = bin.Length;
            char[] a = bin.ToCharArray();
            bool show;
            int low;
            // After the reverse, a[k] is the k-th character from the end of bin, so k equals the
            // bit's position from the least significant end, which is the numbering the switch
            // uses.
            Array.Reverse(a);
            // Visits positions from the highest down. The order does not matter, because each
            // position sets a different property. Example: bin "110" becomes a = "011", so a[0] =
            // '0' goes to HideShowNavPane and the two '1' characters go to HelpWindowsOnTop and
            // NoTitleBar.
            for (low = o - 1; low >= 0; low--)
            {
                show = Hex_Converter.HexConverter.InterpretBitAsBoolean(a[low]);
                InterpretNavPaneBit(low, show);
            }
        }
	
		/// <summary>
		/// Position 0, the last digit that ToString writes and the first character of the reversed
		/// array in Read.
		/// </summary>
		public bool HideShowNavPane { get; set; }
  
		public bool HelpWindowsOnTop { get; set; }

		public bool NoTitleBar { get; set; }
		public bool NoDefaultWindowStyles { get; set; }
		public bool NoDefaultExtendedWindowStyles { get; set; }
		
		public bool UseTriPaneWindow { get; set; }
		
		public bool NoTextonToolbarButtons { get; set; }

		public bool PostWM_QUITMessage { get; set; }
		
		public bool OnCurrentTopicChangesAutomaticallySyncContents { get; set; }
		
		public bool SendTrackingNotificationMessages { get; set; }

		public bool IncludeSearchTab { get; set; }
			
		public bool IncludeHistoryTab { get; set; }

		public bool IncludeFavoritesTab { get; set; }

		public bool PutCurrentHTMLTitleinTitleBar { get; set; }
		
		public bool OnlyDisplayNavigationWindow { get; set; }
		
		public bool DontDisplayToolbar { get; set; }

		public bool MSDNMenu { get; set; }
		
		public bool AdvancedFTSUI { get; set; }

		public bool AfterInitialCreationUserControlsWindow { get; set; }	

		/// <summary>
		/// UseCustomTab1 through UseCustomTab9 occupy positions 19 to 27 in order.
		/// </summary>
		public bool UseCustomTab1 { get; set; }
		public bool UseCustomTab2 { get; set; }
		public bool UseCustomTab3 { get; set; }
		public bool UseCustomTab4 { get; set; }
		public bool UseCustomTab5 { get; set; }
		public bool UseCustomTab6 { get; set; }
		public bool UseCustomTab7 { get; set; }
		public bool UseCustomTab8 { get; set; }
		public bool UseCustomTab9 { get; set; }

		/// <summary>
		/// Position 28, written as the first digit of ToString.
		/// </summary>
		public bool HasMargin { get; set; }
    }
	
	
	/// <summary>
	/// Holds 22 button flags at positions 1 to 22 of the value. Position 0 belongs to no property.
	/// </summary>
	public class Buttons
    {
		// Buttons settings are in 1 hex32 bit .... 8 hex char value.

        public Buttons(string s)
        {
            // Properties not covered by the string's length stay false after construction.
            Read(s);
        }

        /*
        * @return { return the hex form of the bit states of all buttons }
        */
        public string ToString()
        {
            // Joins PreviousTopic (position 22) down to HideShow (position 1), then appends a
            // constant "0" for position 0. This gives 23 digits whose layout matches the one-step
            // shift in InterpretButtons.
            string res = Hex_Converter.HexConverter.InterpretBooleanAsBit(this.PreviousTopic).ToString() +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.NextTopic).ToString() + 
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Font) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Jump2) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Jump1) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Favorites) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.History) + 
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Search) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Index)+
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Print) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Options) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Locate) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Contents) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Notes) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Previous) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Next) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Home) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Refresh) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Stop) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Forward) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.Back) +
                Hex_Converter.HexConverter.InterpretBooleanAsBit(this.HideShow) +
                "0";
            // Because the last digit is always "0", a value read with position 0 set is written
            // back with it cleared.
            return Hex_Converter.HexConverter.Bin2Hex(res);
        }

        /*
        * @param { A hex32 bit of the Buttons status from the [v] section of an HHP file }
        * @return { return is undefined, we call a private method that outputs the properties to public access. }
        */
        public void Read(string hex)
        {
            string bin = Hex_Converter.HexConverter.Hex2Bin(hex);

            int o = bin.Length;
            char[] a = bin.ToCharArray();
            // After the reverse, index k is the position from the least significant end, just as
            // in NavigationPaneStyles.Read.
            System.Array.Reverse(a);
            bool show;
            int low;
            // Every position, including 0, is passed on; InterpretButtons decides which ones map
            // to a property.
            for (low = o - 1; low >= 0; low--)
            {
                show = Hex_Converter.HexConverter.InterpretBitAsBoolean(a[low]);
                // Passes the raw position, which InterpretButtons shifts down by one before
                // matching.
                InterpretButtons(low, show);
            }
        }
	
		/* 
		* @param {i is an integer representing the position of a bit, counted from the lowest bit}
		* 
		*/
		private void InterpretButtons(int i, bool bit)
        {
            // Subtracting one turns position 0 into -1, which matches no case and is dropped, and
            // position 1 sets HideShow. Example: a binary string ending in "10" sets HideShow from
            // its '1' and ignores the final '0', mirroring the "0" that ToString appends.
            // Positions above 22 fall outside the cases and are ignored too.
            switch (i - 1)
            {
                case 0:
                    this.HideShow = bit;
                    break;
                case 1:
                    this.Back = bit;
                    break;
                case 2:
                    this.Forward = bit;
                    break;
                case 3:
                    this.Stop = bit;
                    break;
                case 4:
                    this.Refresh = bit;
                    break;
                case 5:
                    this.Home = bit;
                    break;
                case 6:
                    this.Next = bit;
                    break;
                case 7:
                    this.Previous = bit;
                    break;
                case 8:
                    this.Notes = bit;
                    break;
                case 9:
                    this.Contents = bit;
                    break;
                case 10:
                    this.Locate = bit;
                    break;
                case 11:
                    this.Options = bit;
                    break;
                case 12:
                    this.Print = bit;
                    break;
                case 13:
                    this.Index = bit;
                    break;
                case 14:
                    this.Search = bit;
                    break;
                case 15:
                    this.History = bit;
                    break;
                case 16:
                    this.Favorites = bit;
                    break;
                case 17:
                    this.Jump1 = bit;
                    break;
                case 18:
                    this.Jump2 = bit;
                    break;
                case 19:
                    this.Font = bit;
                    break;
                case 20:
                    this.NextTopic = bit;
                    break;
                case 21:
                    // Position 22 is the highest one read, so longer inputs add no further
                    // buttons.
                    this.PreviousTopic = bit;
                    break;
            }
        }

		/// <summary>
		/// Position 1, the digit just before the constant trailing zero in ToString.
		/// </summary>
		public bool HideShow { get; set; }

		public bool Back { get; set; }

		public bool Forward { get; set;  }

		public bool Stop { get; set; }
		public bool Refresh { get; set; }
		public bool Home { get; set; }
		public bool Next { get; set; }
		public bool Previous { get; set; }
		public bool Notes { get; set; }
		public bool Contents { get; set; }
		public bool Locate { get; set; }
		public bool Options { get; set; }
		public bool Print { get; set; }
		public bool Index { get; set; }
		public bool Search { get; set; }
		public bool History { get; set; }
		public bool Favorites { get; set; }
		public bool Jump1 { get; set; }
		public bool Jump2 { get; set; }
		public bool Font { get; set; }
		public bool NextTopic { get; set; }
		public bool PreviousTopic { get; set; }
    }
}
