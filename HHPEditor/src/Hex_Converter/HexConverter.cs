/*
 * Converts between hex strings and strings of binary digits, and between single bit characters and
 * booleans.
 */
using System;
using System.Text;

namespace Hex_Converter
{
    class HexConverter
    {
        const string hex_prefix = "0x";

        public static string Hex2Bin(string s)
        {
            // Only a lowercase "0x" prefix is stripped; other text is parsed as hex digits.
            if (s.StartsWith(hex_prefix))
                s = s.Substring(2, s.Length - 2);

            StringBuilder sb = new StringBuilder();

            foreach (char c in s.ToCharArray())
            {
                // Each hex digit becomes exactly four bits, so "0xA3" gives "10100011".
                sb.Append(Convert.ToString(Convert.ToInt32(c.ToString(), 16), 2).PadLeft(4, '0'));
            }

            return sb.ToString();
        }
        public static string Bin2Hex(string bin)
        {
            // The output is lowercase and unpadded, so "00001010" gives "0xa".
            return hex_prefix + Convert.ToString(Convert.ToInt32(bin, 2), 16);
        }
        public static bool InterpretBitAsBoolean(char c)
        {
            // Only the character '1' maps to true.
            if (c.ToString() == "1")
                return true;
            else
                return false;
        }
        public static char InterpretBooleanAsBit(bool b)
        {
            if (b)
                return '1';
            else
                return '0';
        }
    }
}
