/*
 * Wraps a CultureInfo as a language chosen by LCID, by English name, or by a hex string such as
 * the one HHPLanguageName builds. From that culture it derives the code page, text encoding, a
 * font charset number and display names. GetLanguages builds the sorted list of selectable
 * cultures, and both the English-name constructor and LanguageExists search that list. Instances
 * compare equal by LCID but sort by English name. Several derived values are cached on first read.
 * A small extension class at the end renders booleans, and nullable booleans, as caller-chosen
 * strings.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Globalization;
using ConfigManager;


namespace HHPEditor
{
    public class LcidLanguage : IEquatable<LcidLanguage>, IComparable<LcidLanguage>
    {
        /// <summary>
        /// Null until the first read of LanguageEncoding, which fills and then reuses it.
        /// </summary>
        Encoding _encoding;
        /// <summary>
        /// An empty string means the name is not cached yet; EnglishName fills it on first read.
        /// </summary>
        string _englishname = "";
        /// <summary>
        /// Stays null after the parameterless constructor or an unmatched English name, and LCID
        /// then returns 0.
        /// </summary>
        CultureInfo _cultureInfo = null;
        /// <summary>
        /// An empty string means not cached yet; HHPLanguageName fills it on first read.
        /// </summary>
        string _hhpLanguageName = "";

        public LcidLanguage() { }
        public LcidLanguage(int CultureId)
        {
            _cultureInfo = new CultureInfo(CultureId);
        }
        /// <summary>
        /// Matches only names in the filtered GetLanguages list, such as "English (United States)".
        /// The first match wins, and with no match the culture stays null.
        /// </summary>
        public LcidLanguage(string EnglishName)
        {
            LcidLanguage found = null;

            // GetLanguages rebuilds the whole culture list on every call, so each lookup scans all
            // cultures again.
            foreach (LcidLanguage l in LcidLanguage.GetLanguages())
            {
                if (l.EnglishName == EnglishName)
                {
                    found = l;
                    break;
                }
            }

            if (found != null)
            {
                _cultureInfo = new CultureInfo(found.LCID);
            }
        }
        /// <summary>
        /// Parses the text that HHPLanguageName produces, such as "0x409 English (United States)",
        /// and ignores everything after the first space. The isHex flag only tells this overload
        /// apart from the English-name constructor.
        /// </summary>
        public LcidLanguage(string hexLcid, bool isHex)
        {
            int lcid = 0;

            if (hexLcid == null) hexLcid = string.Empty;

            if (hexLcid.Length > 0)
            {
                // Keeps the first space-separated token, here "0x409". Lowercasing lets an
                // uppercase "0X" prefix split on 'x' as well.
                hexLcid = hexLcid.Split(' ')[0].Trim().ToLower();
                // The token must contain an 'x'. The text after the first 'x' holds the hex
                // digits, here "409", which parse to 1033.
                hexLcid = hexLcid.Split('x')[1];

                lcid = int.Parse(hexLcid, NumberStyles.HexNumber);
            }
            else
            {
                // Null or empty input falls back to the current culture's LCID.
                lcid = CultureInfo.CurrentCulture.LCID;
            }

            _cultureInfo = new CultureInfo(lcid);
        }

        /// <summary>
        /// The nullable type never carries null here, because the value comes straight from the
        /// culture's ANSI code page.
        /// </summary>
        public int? CodePage
        {
            get { return _cultureInfo.TextInfo.ANSICodePage; }
        }
        public string CodePageWeb
        {
            get
            {
                string re = String.Empty;
                // A code page of 1252 gives "windows-1252", and a code page of 0 gives the empty
                // string.
                if (CodePage != null && CodePage > 0) re = "windows-" + CodePage;
                return re;
            }
        }

        /// <summary>
        /// Hash and equality both key on LCID, so instances built in different ways for the same
        /// culture are equal and hash alike.
        /// </summary>
        public override int GetHashCode() { return LCID.GetHashCode(); }
        public bool Equals(LcidLanguage other)
        {
            return other != null && LCID == other.LCID;
        }
        public override bool Equals(object obj)
        {
            return Equals(obj as LcidLanguage);
        }
        /// <summary>
        /// Orders by EnglishName with culture-sensitive string comparison, not by LCID. The Sort
        /// call in GetLanguages relies on this.
        /// </summary>
        public int CompareTo(LcidLanguage other)
        {
            return (EnglishName.CompareTo(other.EnglishName));
        }

        public CultureInfo CultureInfo
        {
            get { return _cultureInfo; }
            // Assigning a new culture does not clear the English name, HHP name or encoding
            // already cached from earlier reads.
            set { _cultureInfo = value; }
        }
        /// <summary>
        /// English name of the language
        /// </summary>
        public string EnglishName
        {
            get
            {
                // Read from the culture once and kept for later calls.
                if (_englishname.Length == 0) _englishname = _cultureInfo.EnglishName;
                return _englishname;
            }
        }
        public string EnglishNameNoRegion
        {
            get
            {
                string re = EnglishName;
                // Names containing " (" are cut with LeftOf at the parenthesis and then at the
                // space. Other names pass through unchanged.
                if (re.Contains(" (")) return EnglishName.LeftOf('(').LeftOf(' ');
                else return re;
            }
        }
        public string HHPLanguageName
        {
            get
            {
                if (_hhpLanguageName.Length == 0)
                {
                    // Produces the exact form the hex constructor parses back. For example, LCID
                    // 1033 gives "0x409 English (United States)".
                    _hhpLanguageName = this.LCIDhex + " " + this.EnglishName;
                }
                return _hhpLanguageName;
            }
        }
        public int FontCharSet
        {
            get
            {
                // The case labels are LCIDs, and each comment names the language for its value.
                // LCID 1049 returns 204 and 1055 returns 162. An unlisted LCID, or the 0 from a
                // missing culture, takes the default of 0.
                int ress = 0;
                int LangId = LCID;
                switch (LangId)
                {
                    case 1025:
                        ress = 178; // 'Arabic (Saudi Arabia)'
                        break;
                    case 1026:
                        ress = 204; // 'Bulgarian'
                        break;
                    case 1028:
                        ress = 136; // 'Chinese (Traditional)'
                        break;
                    case 1029:
                        ress = 238; // 'Czech'
                        break;
                    case 1032:
                        ress = 161; // 'Greek'
                        break;
                    case 1033:
                        ress = 0; // 'English (United States)'
                        break;
                    case 1037:
                        ress = 177; // 'Hebrew'
                        break;
                    case 1038:
                        ress = 238; // 'Hungarian'
                        break;
                    case 1041:
                        ress = 128; // 'Japanese'
                        break;
                    case 1042:
                        ress = 129; // 'Korean'
                        break;
                    case 1045:
                        ress = 238; // 'Polish'
                        break;
                    case 1048:
                        ress = 238; // 'Romanian'
                        break;
                    case 1049:
                        ress = 204; // 'Russian'
                        break;
                    case 1050:
                        ress = 238; // 'Croatian'
                        break;
                    case 1051:
                        ress = 238; // 'Slovak'
                        break;
                    case 1052:
                        ress = 238; // 'Albanian'
                        break;
                    case 1053:
                        ress = 0; // 'Swedish'
                        break;
                    case 1054:
                        ress = 222; // 'Thai'
                        break;
                    case 1055:
                        ress = 162; // 'Turkish'
                        break;
                    case 1056:
                        ress = 178; // 'Urdu'
                        break;
                    case 1057:
                        ress = 0; // 'Indonesian'
                        break;
                    case 1058:
                        ress = 204; // 'Ukrainian'
                        break;
                    case 1059:
                        ress = 204; // 'Belarusian'
                        break;
                    case 1060:
                        ress = 238; // 'Slovenian'
                        break;
                    case 1061:
                        ress = 186; // 'Estonian'
                        break;
                    case 1062:
                        ress = 186; // 'Latvian'
                        break;
                    case 1063:
                        ress = 186; // 'Lithuanian'
                        break;
                    case 1065:
                        ress = 178; // 'Farsi'
                        break;
                    case 1066:
                        ress = 163; // 'Vietnamese'
                        break;
                    case 1068:
                        ress = 162; // 'Azeri (Latin)'
                        break;
                    case 1071:
                        ress = 204; // 'FYRO Macedonian'
                        break;
                    case 1087:
                        ress = 204; // 'Kazakh'
                        break;
                    case 1088:
                        ress = 204; // 'Kyrgyz'
                        break;
                    case 1091:
                        ress = 162; // 'Uzbek (Latin)'
                        break;
                    case 1092:
                        ress = 204; // 'Tatar'
                        break;
                    case 1104:
                        ress = 204; // 'Mongolian'
                        break;
                    case 2049:
                        ress = 178; // 'Arabic (Iraq)'
                        break;
                    case 2052:
                        ress = 134; // 'Chinese (PRC)'
                        break;
                    case 2057:
                        ress = 0; // 'English (United Kingdom)'
                        break;
                    case 2066:
                        ress = 130; // 'Korean (Johab)'
                        break;
                    case 2073:
                        ress = 204; // 'Russian (Moldova)'
                        break;
                    case 2074:
                        ress = 238; // 'Serbian (Latin)'
                        break;
                    case 2077:
                        ress = 0; // 'Swedish (Finland)'
                        break;
                    case 2092:
                        ress = 204; // 'Azeri (Cyrillic)'
                        break;
                    case 2115:
                        ress = 204; // 'Uzbek (Cyrillic)'
                        break;
                    case 3073:
                        ress = 178; // 'Arabic (Egypt)'
                        break;
                    case 3076:
                        ress = 136; // 'Chinese (Hong Kong)'
                        break;
                    case 3081:
                        ress = 0; // 'English (Australia)'
                        break;
                    case 3098:
                        ress = 204; // 'Serbian (Cyrillic)'
                        break;
                    case 4097:
                        ress = 178; // 'Arabic (Libya)'
                        break;
                    case 4100:
                        ress = 134; // 'Chinese (Singapore)'
                        break;
                    case 4105:
                        ress = 0; // 'English (Canada)'
                        break;
                    case 4122:
                        ress = 238; // 'Croatian (Bosnia and Herzegovina)'
                        break;
                    case 5121:
                        ress = 178; // 'Arabic (Algeria)'
                        break;
                    case 5129:
                        ress = 0; // 'English (New Zealand)'
                        break;
                    case 6145:
                        ress = 178; // 'Arabic (Morocco)'
                        break;
                    case 6153:
                        ress = 0; // 'English (Ireland)'
                        break;
                    case 7169:
                        ress = 178; // 'Arabic (Tunisia)'
                        break;
                    case 7177:
                        ress = 0; // 'English (South Africa)'
                        break;
                    case 8193:
                        ress = 178; // 'Arabic (Oman)'
                        break;
                    case 8201:
                        ress = 0; // 'English (Jamaica)'
                        break;
                    case 9217:
                        ress = 178; // 'Arabic (Yemen)'
                        break;
                    case 10241:
                        ress = 178; // 'Arabic (Syria)'
                        break;
                    case 11265:
                        ress = 178; // 'Arabic (Jordan)'
                        break;
                    case 12289:
                        ress = 178; // 'Arabic (Lebanon)'
                        break;
                    case 13313:
                        ress = 178; // 'Arabic (Kuwait)'
                        break;
                    case 14337:
                        ress = 178; // 'Arabic (U.A.E.)'
                        break;
                    case 15361:
                        ress = 178; // 'Arabic (Bahrain)'
                        break;
                    case 16385:
                        ress = 178; // 'Arabic (Qatar)'
                        break;
                    default:
                        ress = 0;
                        break;
                }
                return ress;
            }
        }
        /// <summary>
        /// LCID for the language
        /// </summary>
        public int LCID
        {
            get
            {
                // With no culture set, this returns 0 instead of dereferencing null, and the hash
                // code and equality inherit that 0.
                if (_cultureInfo != null)
                {
                    return _cultureInfo.LCID;
                }
                else
                {
                    return 0;
                }
            }
        }
        public string LCIDhex
        {
            // Formats in uppercase hex without padding, so 1033 becomes "0x409", matching what the
            // hex constructor accepts.
            get { return String.Format("0x{0:X}", LCID); }
        }
        /// <summary>
        /// Returns all available languages
        /// </summary>
        public static List<LcidLanguage> GetLanguages()
        {
            // Builds a fresh list with one new instance per culture on every call, and nothing is
            // cached between calls.
            List<LcidLanguage> languages = new List<LcidLanguage>();
            CultureInfo[] cultures = CultureInfo.GetCultures(CultureTypes.InstalledWin32Cultures);
            // Mono reports no Win32 cultures: there the specific cultures stand for them.
            if (cultures.Length == 0) cultures = CultureInfo.GetCultures(CultureTypes.SpecificCultures);

            foreach (CultureInfo ci in cultures)
            {
                CultureInfo thisCulture = ci;
                LcidLanguage l = new LcidLanguage(thisCulture.LCID);
                // Keeps only cultures whose English name contains "(" and drops LCID 1026. The
                // non-short-circuit & evaluates both tests.
                if ((l.EnglishName.Contains("(") & (l.LCID != 1026)))
                {
                    languages.Add(l);
                }
            }
            // Sorting uses CompareTo, so the list comes out in English-name order.
            languages.Sort();
            return languages;
        }

        /// <summary>
        /// Returns true if the language exists
        /// </summary>
        internal static bool LanguageExists(LcidLanguage language)
        {
            // Matches by LCID against the filtered list, so an installed culture that GetLanguages
            // drops still returns false.
            foreach (var l in LcidLanguage.GetLanguages())
            {
                if (l.LCID == language.LCID) return true;
            }
            return false;
        }
        public Encoding LanguageEncoding
        {
            get
            {
                if (_encoding == null)
                {
                    // Built from the culture's ANSI code page on first read and reused afterwards,
                    // even if CultureInfo is reassigned.
                    _encoding = Encoding.GetEncoding(_cultureInfo.TextInfo.ANSICodePage);
                }

                return _encoding;
            }
        }
    }
}

/// <summary>
/// Lets callers choose the text printed for true and false. Bool has no instance ToString with two
/// string parameters, so these extension overloads are the ones selected.
/// </summary>
public static class BooleanExtensions
{
    public static string ToString(this Boolean boo, string TrueValue, string FalseValue)
    {
        // For example, true.ToString("Yes", "No") returns "Yes".
        if (boo) return TrueValue; else return FalseValue;
    }
    public static string ToString(this Nullable<Boolean> boo, string TrueValue, string FalseValue)
    {
        // A null value gives the empty string rather than either caller string, while false with
        // "Yes" and "No" gives "No".
        if (boo != null)
        {
            if (boo == true) return TrueValue; else return FalseValue;
        }
        else return "";
    }
}
