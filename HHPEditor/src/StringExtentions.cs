/*
 * String helpers for parsing and writing project files: splitting at a character, quote handling,
 * building a relative path, and checks and conversions for hex, number and boolean text.
 */
using System;
using System.Linq;
using System.IO;
using System.Text.RegularExpressions;

namespace HHPEditor
{
    public static class StringExtentions
    {
        //Left and right of a character
        public static string LeftOf(this string s, char c)
        {
            // The split is at the first occurrence, so for "a=b=c" LeftOf('=') gives "a" and
            // RightOf('=') gives "b=c". Without the character, both return the whole string.
            int pos = s.IndexOf(c);
            if (pos >= 0)
            {
                return s.Substring(0, pos);
            }
            else
                return s;
        }

        public static string RightOf(this string s, char c)
        {
            int pos = s.IndexOf(c);
            if (pos == -1) return s;
            else
                return s.Substring(pos + 1);
        }

        /// <summary>
        /// Returns the text between a leading and a trailing double quote. Text that is not quoted
        /// at both ends, or is shorter than two characters, gives an empty string rather than the
        /// input.
        /// </summary>
        public static string TrimDoubleQuotes(this string s)
        {
            int L = s.Length;
            if (L >= 2)
                if (s.StartsWith("\"") & s.EndsWith("\""))
                {
                    return s.Substring(1, L - 2);
                }
            return string.Empty;
        }

        public static string EvaluateRelativePath(this string mainDirPath, string absoluteFilePath)
        {
            // Paths are compared segment by segment, ignoring case. Example: main C:\Help\Proj and
            // file C:\Help\Img\a.png share two segments, so one ".." is added for Proj, giving
            // ..\Img\a.png. When the file lies inside main, the path starts with ".", as in
            // .\a.htm.
            String[] aPathParts = mainDirPath.Trim(Path.DirectorySeparatorChar).Split(Path.DirectorySeparatorChar);
            String[] aFileParts = absoluteFilePath.Trim(Path.DirectorySeparatorChar).Split(Path.DirectorySeparatorChar);
            int i;
            int j = 0;

            for (i = 0; i < Math.Min(aPathParts.Length, aFileParts.Length); i++)
            {
                if (!aPathParts[i].ToLower().Equals(aFileParts[i].ToLower()))
                {
                    break;
                }
                ++j;
            }

            // With no common first segment, for example on different drives, the absolute path is
            // returned unchanged.
            if (j == 0)
            {
                return absoluteFilePath;
            }
            else
            {
                String sRelativePath = String.Empty;
                for (i = j; i < aPathParts.Length; i++)
                {
                    if (i > j)
                    {
                        sRelativePath += Path.DirectorySeparatorChar;
                    }
                    sRelativePath += "..";
                }
                if (sRelativePath.Length == 0)
                {
                    sRelativePath = ".";
                }
                for (i = j; i < aFileParts.Length; i++)
                {
                    sRelativePath += Path.DirectorySeparatorChar;
                    sRelativePath += aFileParts[i];
                }
                return sRelativePath;
            }
        }

        public static bool IsNullOrEmpty(this string str)
        {
            return (str == null || str == string.Empty);
        }

        public static string BetweenDoubleQuotes(this string str)
        {
            return "\"" + str + "\"";
        }
        public static bool IsHex(this string str)
        {
            string number;
            // An optional 0x prefix is accepted, and the rest must consist of hex digits only, as
            // in 0x1F00.
            if (str.StartsWith("0x"))
                number = str.Substring(2, str.Length - 2);
            else
                number = str;
            return Regex.Matches(number, @"[0-9a-fA-F]").Count.Equals(number.Length);
        }

        public static bool IsDecimal(this string theValue)
        {
            // Parsing follows the current culture, so decimal and group separators depend on the
            // machine settings.
            try
            {
                Convert.ToDouble(theValue);
                return true;
            }
            catch
            {
                return false;
            }
        }
        public static bool IsInteger(this string theValue)
        {
            try
            {
                Convert.ToInt32(theValue);
                return true;
            }
            catch
            {
                return false;
            }
        }

        public static bool ToBoolean(this string str)
        {
            // The comparison ignores case, so "True" and "TRUE" both convert, while any other
            // text, including "Yes", throws.
            string up = str.ToUpper();
            switch (up)
            {
                case "TRUE":
                    return true;
                case "FALSE":
                    return false;
            }
            throw new Exception("Can't convert string to boolean");
        }

        public static bool ToBoolean(this string str, string TrueString, string FalseString)
        {
            // Same rule with words chosen by the caller, such as Yes and No; if both words are
            // equal, the true word wins.
            string up = str.ToUpper();
            if (up == TrueString.ToUpper())
                return true;
            else if (up == FalseString.ToUpper())
                return false;
            else
                throw new Exception("Can't convert string to boolean");
        }
    }
}
