namespace HHPEditor
{
	/// <summary>
	/// HTML Help Window Styles, kept as the value written in the project file.
	/// </summary>
	internal struct StyleFlags
	{	
		/// <summary>
		/// Kept verbatim, so ToString returns exactly the value given. A default instance returns
		/// null.
		/// </summary>
		string str;
        public StyleFlags(string value)
        {
            this.str = value;
        }

        public string ToString()
        {
            return this.str;
        }
    }

    internal struct ExtendedStyleFlags
    {
        string str;
        public ExtendedStyleFlags(string value)
        {
            this.str = value;
        }

        public string ToString()
        {
            return this.str;
        }
    }
}
