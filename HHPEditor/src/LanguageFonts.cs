/*
 * Builds the list of font family names offered for a language, where the language is picked by its
 * English display name. The constructor turns that name into a Language value by matching it
 * against LanguageEnglishName, then SetLanguageFonts replaces the font list with a script-specific
 * set. Font turns each FF value into the family name text, and Fonts hands the finished list to
 * callers. Every list starts with an empty string entry ahead of the family names.
 */
using System;
using System.Collections.Generic;

namespace HHPEditor
{
	public class LanguageFonts
	{
		/// <summary>
		/// Holds the current font list. Each branch of SetLanguageFonts assigns a new list here
		/// rather than adding to the old one.
		/// </summary>
		List<string> fonts;

		/// <summary>
		/// The name is resolved and the list filled during construction, so Fonts returns a filled
		/// list as soon as the object exists.
		/// </summary>
		public LanguageFonts(string englishname, bool IncludeEmpty)
		{
			Language lang = GetLanguage(englishname);
			SetLanguageFonts(lang, IncludeEmpty);
		}

		/// <summary>
		/// Spells out family names that contain spaces, hyphens or other characters an enum
		/// identifier cannot hold. Any other value falls to the default branch, which returns the
		/// identifier itself. For example, FF.Arial is not listed, so it becomes "Arial" through
		/// ToString.
		/// </summary>
		public string Font(FF ff)
		{
			switch (ff)
			{
				case FF.AngsanaNew:				return "Angsana New";
				case FF.AgencyFB:				return "Agency FB";
				case FF.ArabicTypesetting:		return "Arabic Typesetting";
				case FF.ArialBlack:				return "Arial Black";
				case FF.BrowalliaNew:			return "Browallia New";
				case FF.CambriaMath:			return "Cambria Math";
				case FF.ComicSansMS:			return "Comic Sans MS";
				case FF.CordiaNew:				return "Cordia New";
				case FF.CourierNew:				return "Courier New";
				case FF.DFKaiSB:				return "DFKai-SB";
				case FF.EstrangeloEdessa:		return "Estrangelo Edessa";
				case FF.IskoolaPota:			return "Iskoola Pota";
				case FF.LevenimMT:				return "Levenim MT";
				case FF.LucidaConsole:			return "Lucida Console";
				case FF.LucidaSansUnicode:		return "Lucida Sans Unicode";
				case FF.MalgunGothic:			return "Malgun Gothic";
				case FF.MicrosoftHimalaya:		return "Microsoft Himalaya";
				case FF.MicrosoftJhengHei:		return "Microsoft JhengHei";
				case FF.MicrosoftSansSerif:		return "Microsoft Sans Serif";
				case FF.MicrosoftTaiLe:			return "Microsoft Tai Le";
				case FF.MicrosoftUighur:		return "Microsoft Uighur";
				case FF.MicrosoftYaHei:			return "Microsoft YaHei";
				case FF.MicrosoftYiBaiti:		return "Microsoft Yi Baiti";
				case FF.MingLiU_HKSCS:			return "MingLiU_HKSCS";
				case FF.MingLiU_HKSCSExtB:		return "MingLiU_HKSCS-ExtB";
				case FF.MingLiUExtB:			return "MingLiU-ExtB";
				case FF.MongolianBaiti:			return "Mongolian Baiti";
				case FF.MSGothic:				return "MS Gothic";
				case FF.MSMincho:				return "MS Mincho";
				case FF.MSUIGothic:				return "MS UI Gothic";
				case FF.MVBoli:					return "MV Boli";
				case FF.PalatinoLinotype:		return "Palatino Linotype";
				case FF.PlantagenetCherokee:	return "Plantagenet Cherokee";
				case FF.SegoePrint:				return "Segoe Print";
				case FF.SegoeScript:			return "Segoe Script";
				case FF.SegoeUI:				return "Segoe UI";
				case FF.SimplifiedArabic:		return "Simplified Arabic";
				case FF.SimSunExtB:				return "SimSun-ExtB";
				case FF.TimesNewRoman:			return "Times New Roman";
				case FF.TraditionalArabic:		return "Traditional Arabic";
				case FF.TrebuchetMS:			return "Trebuchet MS";
				default:						return ff.ToString();
			}
		}

		/// <summary>
		/// Gives the display form of a language, and GetLanguage matches incoming names against
		/// this output. Only names needing spaces are listed here, such as TaiNüa becoming "Tai
		/// Nüa". Every other value returns its identifier unchanged, so "Simplified Chinese" only
		/// matches because of its case here.
		/// </summary>
		public string LanguageEnglishName(Language lng)
		{
			switch (lng)
			{
				case Language.TaiNüa:				return "Tai Nüa";
				case Language.FYROMacedonian:		return "FYRO Macedonian";
				case Language.SimplifiedChinese:	return "Simplified Chinese";
				case Language.TraditionalChinese:	return "Traditional Chinese";
				default: return lng.ToString();
			}
		}

		/// <summary>
		/// Walks every Language value in turn and returns the first whose display name equals the
		/// argument. The == comparison is exact and case-sensitive, so "tai nüa" would not match
		/// "Tai Nüa".
		/// </summary>
		private Language GetLanguage(string EnglishName)
		{
			foreach (Language lang in Enum.GetValues(typeof(Language)))
				if (LanguageEnglishName(lang) == EnglishName)
					return lang;
			// No display name matched, so the name is unrecognised. SetLanguageFonts then takes
			// its default branch and returns the Arial and Tahoma list.
			return Language.Unspecified;
		}

		private bool IsBaltic(Language lang)
		{
			switch (lang)
			{
				// Baltic
				case Language.Estonian:
				case Language.Latvian:
				case Language.Lithuanian:
					break;
			}
			return false;
		}

		/// <summary>
		/// Serbian is listed here and also in IsCyrillic. SetLanguageFonts calls this method first,
		/// so Serbian takes the Latin path, and both paths call the same builder anyway.
		/// </summary>
		private bool IsLatin(Language lang)
		{
			switch (lang)
			{
				// Latin				
				case Language.Afrikaans:
				case Language.Albanian:
				case Language.Basque:
				case Language.Catalan:
				case Language.Croatian:
				case Language.Czech:
				case Language.Danish:
				case Language.Dutch:
				case Language.English:
				case Language.Faroese:
				case Language.Finnish:
				case Language.French:
				case Language.Galician:
				case Language.German:
				case Language.Hungarian:
				case Language.Icelandic:
				case Language.Indonesian:
				case Language.Italian:
				case Language.Malay:
				case Language.Norwegian:
				case Language.Polish:
				case Language.Portuguese:
				case Language.Romanian:
				case Language.Serbian:
				case Language.Slovak:
				case Language.Slovenian:
				case Language.Spanish:
				case Language.Swedish:	
				case Language.Swahili:						
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Checked only after IsLatin has returned false. Any language in both lists therefore
		/// never reaches this test.
		/// </summary>
		private bool IsCyrillic(Language lang)
		{
			// Cyrillic
			switch (lang)
			{
				case Language.Azeri:
				case Language.Belarusian:
				case Language.Bulgarian:
				case Language.FYROMacedonian:
				case Language.Kazakh:
				case Language.Kyrgyz:
				case Language.Mongolian:
				case Language.Russian:
				case Language.Serbian:
				case Language.Tatar:
				case Language.Ukrainian:
				case Language.Uzbek:					
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Replaces the list shared by Latin, Cyrillic and Greek languages. The Arabic case in
		/// SetLanguageFonts builds the same entries in the same order inline.
		/// </summary>
		private void SetLanguageFontsLatinGreekCyrillic()
		{
			// The empty first entry comes before the family names, matching every other list this
			// class builds.
			fonts = new List<string>(new string[] {"", Font(FF.Andalus), Font(FF.ArabicTypesetting), Font(FF.Arial), Font(FF.ArialBlack), Font(FF.CourierNew), Font(FF.MicrosoftSansSerif), Font(FF.SegoeUI), 
				Font(FF.SimplifiedArabic), Font(FF.Tahoma), Font(FF.TimesNewRoman), Font(FF.TraditionalArabic)});
		}

		/// <summary>
		/// The tests run in order: the Latin set first, then the Cyrillic set, then the switch over
		/// other scripts. The first branch that matches assigns the list and ends the method.
		/// </summary>
		private void SetLanguageFonts(Language lang, bool IncludeEmpty)
		{
			if (IsLatin(lang))
			{
				SetLanguageFontsLatinGreekCyrillic();
				return;
			}

			if (IsCyrillic(lang))
			{
				SetLanguageFontsLatinGreekCyrillic();
				return;
			}

			// Reached only when the language is in neither the Latin nor the Cyrillic set. Each
			// case builds a new list with the empty entry first and the script's families after
			// it.
			switch (lang)
			{
				// Greek
				case Language.Greek:
					SetLanguageFontsLatinGreekCyrillic();
					break;

				// Arabic
				case Language.Arabic:
					fonts = new List<string>(new string[] {"", Font(FF.Andalus), Font(FF.ArabicTypesetting), Font(FF.Arial), Font(FF.ArialBlack), Font(FF.CourierNew), Font(FF.MicrosoftSansSerif), Font(FF.SegoeUI), 
						Font(FF.SimplifiedArabic), Font(FF.Tahoma), Font(FF.TimesNewRoman), Font(FF.TraditionalArabic)});
					break;

				// Armenian
				case Language.Armenian:
				// Georgian has no statements of its own, so it falls into the Armenian branch and
				// shares the single Sylfaen entry.
				case Language.Georgian:
					fonts = new List<string>(new string[] {"", Font(FF.Sylfaen)});
					break;

				// Bengali
				case Language.Bengali:
					fonts = new List<string>(new string[] {"", Font(FF.Vrinda)});
					break;

				// Cantonese
				case Language.Cantonese:
					fonts = new List<string>(new string[] {"", Font(FF.MingLiU_HKSCS), Font(FF.MingLiU_HKSCSExtB)});
					break;

				// Cherokee
				case Language.Cherokee:
					fonts = new List<string>(new string[] {"", Font(FF.PlantagenetCherokee)});
					break;

				// Devanagari
				case Language.Devanagari:
					fonts = new List<string>(new string[] {"", Font(FF.Mangal)});
					break;

				// Ethiopic
				case Language.Ethiopic:
					fonts = new List<string>(new string[] {"", Font(FF.Nyala)});
					break;

				// Gujarati
				case Language.Gujarati:
					fonts = new List<string>(new string[] {"", Font(FF.Shruti)});
					break;

				// Gurmukhi
				case Language.Gurmukhi:
					fonts = new List<string>(new string[] {"", Font(FF.Raavi)});
					break;

				// Hebrew
				case Language.Hebrew:
					// Mixes Hebrew-specific families with general ones such as Arial, Tahoma and
					// Lucida Sans Unicode.
					fonts = new List<string>(new string[] {"", Font(FF.Aharoni), Font(FF.Arial), Font(FF.ArialBlack), Font(FF.CourierNew), Font(FF.David), Font(FF.FrankRuehl), Font(FF.Gisha),
						Font(FF.LevenimMT), Font(FF.Miriam), Font(FF.Narkisim), Font(FF.Rod), Font(FF.TimesNewRoman), Font(FF.MicrosoftSansSerif), Font(FF.Tahoma), Font(FF.LucidaSansUnicode)});
					break;

				// Japanese
				case Language.Japanese:
					fonts = new List<string>(new string[] {"", Font(FF.Meiryo), Font(FF.MSGothic), Font(FF.MSMincho), Font(FF.MSUIGothic)});
					break;

				// Kannada
				case Language.Kannada:
					fonts = new List<string>(new string[] {"", Font(FF.Tunga)});
					break;

				// Khmer
				case Language.Khmer:
					fonts = new List<string>(new string[] {"", Font(FF.DaunPenh), Font(FF.MoolBoran)});
					break;

				// Korean
				case Language.Korean:
					fonts = new List<string>(new string[] {"", Font(FF.Batang), Font(FF.Dotum), Font(FF.Gulim), Font(FF.Gungsuh), Font(FF.MalgunGothic)});
					break;

				// Lao
				case Language.Lao:
					fonts = new List<string>(new string[] {"", Font(FF.DokChampa)});
					break;

				// Malayalam
				case Language.Malayalam:
					fonts = new List<string>(new string[] {"", Font(FF.Kartika)});
					break;

				// Mongolian
				case Language.Mongolian:
					fonts = new List<string>(new string[] {"", Font(FF.MongolianBaiti)});
					break;

				// Oriya
				case Language.Oriya:
					fonts = new List<string>(new string[] {"", Font(FF.Kalinga)});
					break;

				// Simplified Chinese
				case Language.SimplifiedChinese:
					fonts = new List<string>(new string[] {"", Font(FF.FangSong), Font(FF.MicrosoftYaHei), Font(FF.NSimSun), Font(FF.SimHei), Font(FF.SimKai), Font(FF.SimSun), Font(FF.SimSunExtB)});
					break;

				// Sinhala
				case Language.Sinhala:
					fonts = new List<string>(new string[] {"", Font(FF.IskoolaPota)});
					break;

				// Syriac
				case Language.Syriac:
					fonts = new List<string>(new string[] {"", Font(FF.EstrangeloEdessa)});
					break;

				// Tai Nüa
				case Language.TaiNüa:
					fonts = new List<string>(new string[] {"", Font(FF.MicrosoftTaiLe)});
					break;

				// Tamil
				case Language.Tamil:
					fonts = new List<string>(new string[] {"", Font(FF.Latha)});
					break;

				// Telugu
				case Language.Telugu:
					fonts = new List<string>(new string[] {"", Font(FF.Gautami)});
					break;

				// Thaana
				case Language.Thaana:
					fonts = new List<string>(new string[] {"", Font(FF.MVBoli)});
					break;

				// Thai
				case Language.Thai:
					// Gives Thai the longest list, with eighteen entries including the empty one.
					// DokChampa appears here as well as in the Lao list.
					fonts = new List<string>(new string[] {"", Font(FF.MicrosoftSansSerif), Font(FF.Tahoma), Font(FF.AngsanaNew), Font(FF.AngsanaUPC),
						Font(FF.BrowalliaNew), Font(FF.BrowalliaUPC), Font(FF.CordiaNew), Font(FF.CordiaUPC), Font(FF.DilleniaUPC), Font(FF.DokChampa),
						Font(FF.EucrosiaUPC), Font(FF.FreesiaUPC), Font(FF.IrisUPC), Font(FF.JasmineUPC), Font(FF.KodchiangUPC), Font(FF.Leelawadee), Font(FF.LilyUPC)});
					break;

				// Tibetan
				case Language.Tibetan:
					fonts = new List<string>(new string[] {"", Font(FF.MicrosoftHimalaya)});
					break;

				// Traditional Chinese
				case Language.TraditionalChinese:
					fonts = new List<string>(new string[] {"", Font(FF.DFKaiSB), Font(FF.MicrosoftJhengHei), Font(FF.MingLiU), Font(FF.MingLiUExtB)});
					break;

				// Uighur
				case Language.Uighur:
					fonts = new List<string>(new string[] {"", Font(FF.MicrosoftUighur)});
					break;

				// Yi
				case Language.Yi:
					fonts = new List<string>(new string[] {"", Font(FF.MicrosoftYiBaiti)});
					break;

				// Catches Language.Unspecified from an unrecognised name and any value without a
				// case of its own. Such languages get only Arial and Tahoma after the empty entry.
				default:
					fonts = new List<string>(new string[] {"", Font(FF.Arial), Font(FF.Tahoma)});
					break;
			}
		}

		/// <summary>
		/// Returns the field itself, so a caller that changes the returned list changes this
		/// object's list too.
		/// </summary>
		public List<string> Fonts { get { return fonts; } }
	}
}
