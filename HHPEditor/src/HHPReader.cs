/*
 * Parses a project file line by line into an HHP. Section headers switch the current section, and
 * every other non-blank line is routed by ProcessLine to a handler that fills the matching part of
 * the hhp field. Text after ';' is cut off and lines are trimmed before any matching. Any
 * exception during the read, whether from a malformed line, a duplicate key or the file itself, is
 * shown in a message box and makes the result null. Read also records the project folder and name
 * in HelpCaptureOptions.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace HHPEditor
{
    public class HHPReader
    {
        /// <summary>
        /// Shared by all handlers. One reader fills one HHP, so calling Read twice on the same
        /// instance adds to the same object, and repeated aliases, maps or windows then hit
        /// duplicate keys.
        /// </summary>
        HHP hhp = new HHP();
        public HHP Read(string path)
        {
            hhp.Filename = path;
            HelpCaptureOptions.ProjectFolder = System.IO.Path.GetDirectoryName(path);
            HelpCaptureOptions.ProjectName = System.IO.Path.GetFileNameWithoutExtension(path);
            Sections sec = Sections.Unspecified;
            // Ensures Options.DefaultFont is non-null even when the file has no DefaultFont line;
            // a later DefaultFont line replaces it.
            hhp.Options.DefaultFont = new DefaultFont(string.Empty);
            try
            {
                // Text is decoded with Encoding.Default; the encoding is not detected from the
                // file.
                using (System.IO.StreamReader sr = new System.IO.StreamReader(path, Encoding.Default))
                {
                    string line;

                    while ((line = sr.ReadLine()) != null)
                    {
                        // Everything from the first ';' on is dropped, so a value can never
                        // contain a semicolon: "Title=A;B" is read as "Title=A".
                        string[] arr = line.Split(';');
                        line = arr[0].Trim(); //Remove comments

                        // Headers match ignoring case and surrounding spaces, so "[files]" selects
                        // FILES; header lines themselves never reach ProcessLine.
                        switch (line.Trim().ToUpper())
                        {
                            case "[OPTIONS]":
                                sec = Sections.OPTIONS;
                                continue;
                            case "[WINDOWS]":
                                sec = Sections.WINDOWS;
                                continue;
                            // Lines under this header pass the checks below, but ProcessLine has
                            // no case for MERGEFILES, so they are dropped.
                            case "[MERGE FILES]":
                                sec = Sections.MERGEFILES;
                                continue;
                            case "[FILES]":
                                sec = Sections.FILES;
                                continue;
                            case "[TEXT POPUPS]":
                                sec = Sections.TEXTPOPUPS;
                                continue;
                            case "[INFOTYPES]":
                                sec = Sections.INFOTYPES;
                                continue;
                            case "[MAP]":
                                sec = Sections.MAP;
                                continue;
                            case "[ALIAS]":
                                sec = Sections.ALIAS;
                                continue;
                            case "[SUBSETS]":
                                sec = Sections.SUBSETS;
                                continue;
                            case "":
                                continue;
                            default:
                                // A '[' line that is not a known header ends the whole read.
                                if (line.StartsWith("[")) throw new HHPException("Unknown linestart [ or section");
                                break;
                        }
                        // Content before the first header is an error, so apart from blank lines
                        // and comments a file must start with a section header.
                        if (sec == Sections.Unspecified) throw new HHPException("Unspecified section");
                        ProcessLine(sec, line);
                    }
                }
                // Reached only when every line was accepted or skipped; otherwise the catch shows
                // the exception message and returns null, so callers must check for null.
                return hhp;
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); return null; }
        }
        private void ProcessLine(Sections sec, string line)
        {
            // FILES, TEXT POPUPS, INFOTYPES and SUBSETS lines are stored verbatim; the other
            // sections are parsed. The bool results of the handlers are ignored here, so a false
            // return simply drops the line.
            switch (sec)
            {
                case Sections.OPTIONS:
                    ProcessOPTIONS(sec, line);
                    break;
                case Sections.FILES:
                    hhp.Files.Add(line);
                    break;
                case Sections.ALIAS:
                    ProcessALIASES(sec, line);
                    break;
                case Sections.MAP:
                    ProcessMAPPINGS(sec, line);
                    break;
                case Sections.WINDOWS:
                    ProcessWINDOWS(sec, line);
                    break;
                case Sections.TEXTPOPUPS:
                    hhp.TextPopups.Add(line);
                    break;
                case Sections.INFOTYPES:
                    hhp.InfoTypes.Add(line);
                    break;
                case Sections.SUBSETS:
                    hhp.Subsets.Add(line);
                    break;
            }
        }
        private bool ProcessWINDOWS(Sections sec, string line)
        {
            Window window = new Window();
            // Window.Read throws on a malformed line rather than returning false, and
            // Hashtable.Add throws when two windows share a type name; either exception ends the
            // read.
            if (window.Read(line))
            {
                hhp.Windows.Add(window.WindowType, window);
                return true;
            }
            else return false;
        }
        private bool ProcessMAPPINGS(Sections sec, string line)
        {
            // "#include map.h" goes into MappingIncludes as "map.h"; "#define IDH_X 100" goes
            // into Mappings as IDH_X = 100. Any other line aborts the read.
            if (line.ToLower().StartsWith("#include"))
            {
                // Substring(9) skips the directive plus exactly one character, so "#include
                // map.h" with two spaces stores " map.h" with a leading space.
                hhp.MappingIncludes.Add(line.Substring(9));
                return true;
            }
            else if (line.ToLower().StartsWith("#define"))
            {
                // A #define with a name but no value yields one element, so kv[1] throws and the
                // read ends; a repeated name also throws in Hashtable.Add.
                string[] kv = line.Substring(8).Trim().Split(new char[] { ' ', '\t' }, 2, StringSplitOptions.RemoveEmptyEntries);
                hhp.Mappings.Add(kv[0], kv[1].Trim());
                return true;
            }
            else
            {
                throw new HHPException("Line has missing '=': " + line + " in " + sec);
            }
        }
        private bool ProcessALIASES(Sections sec, string line)
        {
            if (line.ToLower().StartsWith("#include"))
            {
                // Uses the same one-character skip as for map includes: "#include alias.h" stores
                // "alias.h".
                hhp.AliasIncludes.Add(line.Substring(9));
                return true;
            }
            else if (line.Contains("="))
            {
                string alias, filename;
                // Only the text before the first '=' and between the first and second '=' is used:
                // "A=b.htm=x" maps A to b.htm. A repeated alias makes Hashtable.Add throw and ends
                // the read.
                string[] kn = line.Split('=');
                alias = kn[0].Trim();
                filename = kn[1].Trim();
                hhp.Aliases.Add(alias, filename);
                return true;
            }
            else
            {
                throw new HHPException("Line has missing '=': " + line + " in " + sec);
            }
        }
        private bool ProcessOPTIONS(Sections sec, string line)
        {
            string val, key;

            Options option = Options.Unspecified;
            if (line.Contains("="))
            {
                // As in ALIAS, the value stops at a second '=': "Title=a=b" gives "a".
                string[] arr = line.Split('=');
                key = arr[0].Trim().ToUpper();
                val = arr[1].Trim();
                // Each Options value's HHPNames.OptionString is compared with the key, ignoring
                // case, and the first match wins. An unknown key returns false, so the line is
                // dropped without error.
                foreach (Options opt in Enum.GetValues(typeof(Options)))
                {
                    if (HHPNames.OptionString(opt).ToUpper() == key)
                    {
                        option = opt;
                        break;
                    }
                }
                if (option == Options.Unspecified) return false;
                else if (val.Length == 0) return false; //All options require value
                else
                {
                    // DefaultFont skips the type checks and is parsed by DefaultFont itself; the
                    // second switch has no case for it, so it goes straight to return true.
                    if (option == Options.DefaultFont) hhp.Options.DefaultFont = new DefaultFont(val);
                    else switch (OptionType(option))
                        {
                            // A value that fails its check returns false and leaves the option
                            // unset. path and string_ options have no case here and take any
                            // non-empty value.
                            case OptionTypes.bool_:
                                if (val.ToLower() != "yes" && val.ToLower() != "no") return false;
                                break;
                            case OptionTypes.decimal_:
                                if (!val.IsDecimal()) return false;
                                break;
                            case OptionTypes.hex:
                                if (!val.IsHex()) return false;
                                break;
                            case OptionTypes.number:
                                if (!val.IsDecimal() && !val.IsHex()) return false;
                                break;
                        }
                    // Options without a case below are matched and validated but not stored.
                    switch (option)
                    {
                        case Options.AutoIndex:
                            hhp.Options.AutoIndex = val.ToBoolean("Yes", "No");
                            break;
                        case Options.AutoTOC:
                            // byte.Parse takes a plain decimal from 0 to 255; anything else throws
                            // and ends the read through the catch in Read.
                            hhp.Options.AutoTOC = byte.Parse(val);
                            break;
                        case Options.BinaryIndex:
                            hhp.Options.BinaryIndex = val.ToBoolean("Yes", "No");
                            break;
                        case Options.BinaryTOC:
                            hhp.Options.BinaryTOC = val.ToBoolean("Yes", "No");
                            break;
                        case Options.Compatibility:
                            hhp.Options.Compatibility = val;
                            break;
                        case Options.CompiledFile:
                            hhp.Options.CompiledFile = val;
                            break;
                        case Options.ContentsFile:
                            hhp.Options.ContentsFile = val;
                            break;
                        case Options.CreateCHIFile:
                            hhp.Options.CreateCHIFile = val.ToBoolean("Yes", "No");
                            break;
                        case Options.DefaultWindow:
                            hhp.Options.DefaultWindow = val;
                            break;
                        case Options.DefaultTopic:
                            hhp.Options.DefaultTopic = val;
                            break;
                        case Options.DisplayCompileNotes:
                            hhp.Options.DisplayCompileNotes = val.ToBoolean("Yes", "No");
                            break;
                        case Options.DisplayCompileProgress:
                            hhp.Options.DisplayCompileProgress = val.ToBoolean("Yes", "No");
                            break;
                        case Options.EnhancedDecompilation:
                            hhp.Options.EnhancedDecompilation = val.ToBoolean("Yes", "No");
                            break;
                        case Options.ErrorLogFile:
                            hhp.Options.ErrorLogFile = val;
                            break;
                        case Options.FullTextSearchStopListFile:
                            hhp.Options.FullTextSearchStopListFile = val;
                            break;
                        case Options.FullTextSearch:
                            hhp.Options.FullTextSearch = val.ToBoolean("Yes", "No");
                            break;
                        case Options.IndexFile:
                            hhp.Options.IndexFile = val;
                            break;
                        case Options.Language:
                            hhp.Options.Language = val;
                            break;
                        case Options.PREFIX:
                            hhp.Options.PREFIX = val;
                            break;
                        case Options.SampleStagingPath:
                            hhp.Options.SampleStagingPath = val;
                            break;
                        case Options.SampleListFile:
                            hhp.Options.SampleListFile = val;
                            break;
                        case Options.Title:
                            hhp.Options.Title = val;
                            break;
                        case Options.TMPDIR:
                            hhp.Options.TMPDIR = val;
                            break;
                        case Options.CustomTab:
                            //UI-Option not in HHP
                            break;
                    }
                    return true;
                }
            }
            else
            {
                throw new HHPException("Line has missing '=': " + line + " in " + sec);
            }
        }
        /// <summary>
        /// Classifies each option for the value checks in ProcessOPTIONS; an option with no case
        /// here counts as string_, which gets no check.
        /// </summary>
        private OptionTypes OptionType(Options option)
        {
            switch (option)
            {
                case Options.AutoIndex:
                    return OptionTypes.bool_;
                case Options.AutoTOC:
                    return OptionTypes.number;
                case Options.BinaryIndex:
                    return OptionTypes.bool_;
                case Options.BinaryTOC:
                    return OptionTypes.bool_;
                case Options.CITATION:
                    return OptionTypes.string_;
                case Options.COMPRESS:
                    return OptionTypes.bool_;
                case Options.COPYRIGHT:
                    return OptionTypes.string_;
                case Options.Compatibility:
                    return OptionTypes.string_;
                case Options.CompiledFile:
                    return OptionTypes.path;
                case Options.ContentsFile:
                    return OptionTypes.path;
                case Options.CreateCHIFile:
                    return OptionTypes.bool_;
                case Options.DefaultWindow:
                    return OptionTypes.string_;
                case Options.DefaultTopic:
                    return OptionTypes.path;
                case Options.DisplayCompileNotes:
                    return OptionTypes.bool_;
                case Options.DisplayCompileProgress:
                    return OptionTypes.bool_;
                case Options.EnhancedDecompilation:
                    return OptionTypes.bool_;
                case Options.ErrorLogFile:
                    return OptionTypes.path;
                case Options.Flat:
                    return OptionTypes.bool_;
                case Options.FullTextSearchStopListFile:
                    return OptionTypes.path;
                case Options.FullTextSearch:
                    return OptionTypes.bool_;
                case Options.IGNORE:
                    return OptionTypes.string_;
                case Options.IndexFile:
                    return OptionTypes.string_;
                case Options.Language:
                    return OptionTypes.string_;
                case Options.PREFIX:
                    return OptionTypes.string_;
                case Options.SampleStagingPath:
                    return OptionTypes.path;
                case Options.SampleListFile:
                    return OptionTypes.path;
                case Options.TMPDIR:
                    return OptionTypes.string_;
                case Options.Title:
                    return OptionTypes.string_;
                case Options.CustomTab:
                    return OptionTypes.string_;
            }
            return OptionTypes.string_;
        }
    }
}
