// Stand-in for BinaryAnalysis.UnidecodeSharp: Unicode text written in ASCII. The served AnyAscii
// package only ships a netcoreapp3.0 build (it needs System.Text.Rune), which net48/Mono cannot
// load, so the letters are decomposed here (FormD), their accents dropped, and the letters with no
// decomposition looked up in a small table.
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace BinaryAnalysis.UnidecodeSharp
{
    public static class Unidecoder
    {
        private static readonly Dictionary<char, string> Letters = new Dictionary<char, string>
        {
            { 'ß', "ss" }, { 'Æ', "AE" }, { 'æ', "ae" }, { 'Ø', "O" }, { 'ø', "o" }, { 'Œ', "OE" },
            { 'œ', "oe" }, { 'Ł', "L" }, { 'ł', "l" }, { 'Đ', "D" }, { 'đ', "d" }, { 'Ð', "D" },
            { 'ð', "d" }, { 'Þ', "Th" }, { 'þ', "th" }, { 'ı', "i" }, { 'Ħ', "H" }, { 'ħ', "h" },
            { '‘', "'" }, { '’', "'" }, { '‚', "," }, { '“', "\"" }, { '”', "\"" }, { '„', "\"" },
            { '–', "-" }, { '—', "-" }, { '…', "..." }, { '€', "EUR" }, { '£', "PS" }, { '©', "(c)" },
            { '®', "(r)" }, { '°', "deg" }, { '×', "x" }, { '÷', "/" }, { '«', "<<" }, { '»', ">>" },
            { '\u00A0', " " }
        };

        /// <summary>
        /// Unicode text written in ASCII letters: "Café" gives "Cafe", "Straße" gives "Strasse".
        /// A character with no ASCII form is dropped. Null gives null.
        /// </summary>
        public static string Unidecode(this string input)
        {
            if (input == null) return null;
            StringBuilder sb = new StringBuilder(input.Length);
            foreach (char c in input.Normalize(NormalizationForm.FormD))
            {
                string s;
                if (c < 0x80)
                    sb.Append(c);
                else if (Letters.TryGetValue(c, out s))
                    sb.Append(s);
                // Accents (combining marks) and anything unknown are left out.
            }
            return sb.ToString();
        }
    }
}
