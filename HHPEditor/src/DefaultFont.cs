/*
 * Holds the value of the DefaultFont option in the form font,points,charset. Read parses it and
 * ToString writes it back; Points and Charset stay null when their field is absent.
 */
using System;

namespace HHPEditor
{
    public class DefaultFont //From *.hhp
    {
        private string _Font;
        public string Font { get { return _Font; } set { _Font = value; } }
        private int? _Points;
        public int? Points { get { return _Points; } set { _Points = value; } }
        private int? _Charset;
        public int? Charset { get { return _Charset; } set { _Charset = value; } }

        public bool IsNullOrEmpty()
        {
            // Reads Font.Length, so Font must be non-null; Read always leaves it at least empty.
            return this.Font.Length == 0 && this.Points == null && this.Charset == null;
        }
        public DefaultFont(string s)
        {
            Read(s);
        }
        public void Read(string s)
        {
            Font = string.Empty;
            if (s.Length > 0)
            {
                // For "Tahoma,8,0" this gives Font "Tahoma", Points 8 and Charset 0. Only Font is
                // reset, so an empty or non-integer field leaves that property as it was.
                string[] arr = s.Split(',');
                if (arr[0].Length > 0) Font = arr[0];
                if (arr.Length > 1)
                {
                    if (arr[1].Length > 0)
                    {
                        if (arr[1].IsInteger()) Points = int.Parse(arr[1]);
                    }
                }
                if (arr.Length > 2)
                {
                    if (arr[2].Length > 0)
                    {
                        if (arr[2].IsInteger()) Charset = int.Parse(arr[2]);
                    }
                }
            }
        }
        public override string ToString()
        {
            string res = string.Empty;
            if (this.Font.Length > 0) res = this.Font.ToString();
            if (this.Points != null) res += ("," + this.Points.ToString());
            if (this.Charset != null)
            {
                // Keeps Charset in the third field when Points is null: Font "Arial" with Charset
                // 0 gives "Arial,,0".
                if (this.Points == null) res += ",";
                res += ("," + this.Charset.ToString());
            }
            return res;
        }
    }
}
