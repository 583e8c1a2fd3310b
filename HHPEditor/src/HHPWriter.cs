/*
 * Serialises an HHP model into .hhp project text and writes it over the target file. Write appends
 * the sections to one StringBuilder in a fixed order: OPTIONS, WINDOWS, FILES, ALIAS, MAP, TEXT
 * POPUPS, INFOTYPES and SUBSETS. The text is saved once at the end with the system default
 * encoding. Each section helper leaves out its header when its collections are empty, except
 * OPTIONS, whose header is always written. Option keys come from HHPNames, and the file and
 * include lists are sorted on the model's own lists, so the HHP passed in is reordered by a call.
 */
using System;
using System.Text;
using System.Collections;
using System.IO;

namespace HHPEditor
{
    public class HHPWriter
    {
        /// <summary>
        /// The whole text is built in memory first, so an exception while building leaves the
        /// target untouched; the file is then replaced, not appended to.
        /// </summary>
        public void Write(HHP hhp, string hhpFilename)
        {
            string fileContent = "";
            StringBuilder sb = new StringBuilder();
            WriteOPTIONS(hhp, sb);
            WriteWINDOWS(hhp, sb);
            WriteFILES(hhp, sb);
            WriteALIASES(hhp, sb);
            WriteMAP(hhp, sb);
            WriteTEXTPOPUPS(hhp, sb);
            WriteINFOTYPES(hhp, sb);
            WriteSUBSETS(hhp, sb);
            fileContent = sb.ToString();

            StreamWriter sw = new StreamWriter(hhpFilename, false, Encoding.Default);
            sw.Write(fileContent);
            sw.Close();
        }

        private void WriteOPTIONS(HHP hhp, StringBuilder sb)
        {
            sb.AppendLine("[OPTIONS]");

            // Lines follow the order Enum.GetValues returns, which is ascending underlying value
            // of Options, not the order of the cases below. An Options value with no case here
            // produces no line.
            foreach (Options key in Enum.GetValues(typeof(Options)))
            {
                switch (key)
                {
                    // Flag options are nullable: an unset one is left out of the file entirely,
                    // and a set one is formatted with the Yes and No texts.
                    case Options.AutoIndex:
                        if (hhp.Options.AutoIndex.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.AutoIndex) + "=" + hhp.Options.AutoIndex.ToString("Yes", "No"));
                        }
                        break;

                    case Options.AutoTOC:
                        if (hhp.Options.AutoTOC.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.AutoTOC) + "=" + hhp.Options.AutoTOC);
                        }
                        break;

                    case Options.BinaryIndex:
                        if (hhp.Options.BinaryIndex.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.BinaryIndex) + "=" + hhp.Options.BinaryIndex.ToString("Yes", "No"));
                        }
                        break;

                    case Options.BinaryTOC:
                        if (hhp.Options.BinaryTOC.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.BinaryTOC) + "=" + hhp.Options.BinaryTOC.ToString("Yes", "No"));
                        }
                        break;

                    case Options.Compatibility:
                        // Text options are tested with IsNullOrEmpty, so a null string and an
                        // empty string both leave the key out.
                        if (!hhp.Options.Compatibility.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.Compatibility) + "=" + hhp.Options.Compatibility);
                        }
                        break;

                    case Options.CompiledFile:
                        if (!hhp.Options.CompiledFile.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.CompiledFile) + "=" + hhp.Options.CompiledFile);
                        }
                        break;

                    case Options.ContentsFile:
                        if (!hhp.Options.ContentsFile.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.ContentsFile) + "=" + hhp.Options.ContentsFile);
                        }
                        break;

                    case Options.CreateCHIFile:
                        if (hhp.Options.CreateCHIFile.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.CreateCHIFile) + "=" + hhp.Options.CreateCHIFile.ToString("Yes", "No"));
                        }
                        break;

                    case Options.DefaultFont:
                        // The font line is written whenever a DefaultFont object exists, whatever
                        // its contents; the value text comes from that object's ToString.
                        if (hhp.Options.DefaultFont != null)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.DefaultFont) + "=" + hhp.Options.DefaultFont.ToString());
                        }
                        break;

                    case Options.DefaultWindow:
                        if (!hhp.Options.DefaultWindow.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.DefaultWindow) + "=" + hhp.Options.DefaultWindow);
                        }
                        else if (hhp.Windows.Count > 0)
                        {
                            foreach (Window win in hhp.Windows.Values)
                            {
                                sb.AppendLine(HHPNames.OptionString(Options.DefaultWindow) + "=" + win.WindowType);
                                break;
                            }
                        }

                        break;

                    case Options.DefaultTopic:
                        if (!hhp.Options.DefaultTopic.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.DefaultTopic) + "=" + hhp.Options.DefaultTopic);
                        }
                        break;

                    case Options.DisplayCompileNotes:
                        if (hhp.Options.DisplayCompileNotes.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.DisplayCompileNotes) + "=" + hhp.Options.DisplayCompileNotes.ToString("Yes", "No"));
                        }
                        break;

                    case Options.DisplayCompileProgress:
                        if (hhp.Options.DisplayCompileProgress.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.DisplayCompileProgress) + "=" + hhp.Options.DisplayCompileProgress.ToString("Yes", "No"));
                        }
                        break;

                    case Options.EnhancedDecompilation:
                        if (hhp.Options.EnhancedDecompilation.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.EnhancedDecompilation) + "=" + hhp.Options.EnhancedDecompilation.ToString("Yes", "No"));
                        }

                        break;

                    case Options.ErrorLogFile:
                        if (!hhp.Options.ErrorLogFile.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.ErrorLogFile) + "=" + hhp.Options.ErrorLogFile);
                        }
                        break;

                    case Options.FullTextSearchStopListFile:
                        if (!hhp.Options.FullTextSearchStopListFile.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.FullTextSearchStopListFile) + "=" + hhp.Options.FullTextSearchStopListFile);
                        }
                        break;

                    case Options.FullTextSearch:
                        if (hhp.Options.FullTextSearch.HasValue)
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.FullTextSearch) + "=" + hhp.Options.FullTextSearch.ToString("Yes", "No"));
                        }
                        break;

                    case Options.IndexFile:
                        if (!hhp.Options.IndexFile.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.IndexFile) + "=" + hhp.Options.IndexFile);
                        }

                        break;

                    case Options.Language:
                        if (!hhp.Options.Language.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.Language) + "=" + hhp.Options.Language);
                        }
                        break;

                    case Options.PREFIX:
                        if (!hhp.Options.PREFIX.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.PREFIX) + "=" + hhp.Options.PREFIX);
                        }

                        break;

                    case Options.SampleStagingPath:
                        if (!hhp.Options.SampleStagingPath.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.SampleStagingPath) + "=" + hhp.Options.SampleStagingPath);
                        }
                        break;

                    case Options.SampleListFile:
                        if (!hhp.Options.SampleListFile.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.SampleListFile) + "=" + hhp.Options.SampleListFile);
                        }
                        break;

                    case Options.Title:
                        if (!hhp.Options.Title.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.Title) + "=" + hhp.Options.Title);
                        }

                        break;

                    case Options.TMPDIR:
                        if (!hhp.Options.TMPDIR.IsNullOrEmpty())
                        {
                            sb.AppendLine(HHPNames.OptionString(Options.TMPDIR) + "=" + hhp.Options.TMPDIR);
                        }
                        break;
                }
            }
        }

        private void WriteWINDOWS(HHP hhp, StringBuilder sb)
        {
            if (hhp.Windows.Count > 0)
            {
                sb.AppendLine("[WINDOWS]");
                // Each window supplies its complete definition line through its own ToString.
                foreach (Window win in hhp.Windows.Values)
                {
                    sb.AppendLine(win.ToString());
                }
            }
        }

        private void WriteFILES(HHP hhp, StringBuilder sb)
        {
            if (hhp.Files.Count > 0)
            {
                // Sorting happens before the header is written, and it changes the order kept in
                // hhp.Files as well as the output.
                hhp.Files.Sort();
                sb.AppendLine("[FILES]");
                foreach (string file in hhp.Files)
                {
                    sb.AppendLine(file);
                }
            }
        }

        private void WriteALIASES(HHP hhp, StringBuilder sb)
        {
            // The section appears if either the include list or the alias table has entries.
            // Sorted include lines come before the key=value alias lines, which keep the table's
            // own enumeration order.
            if (hhp.AliasIncludes.Count > 0 | hhp.Aliases.Count > 0)
            {
                sb.AppendLine("[ALIAS]");

                hhp.AliasIncludes.Sort();
                foreach (string include in hhp.AliasIncludes)
                {
                    sb.AppendLine("#include " + include);
                }
                foreach (DictionaryEntry de in hhp.Aliases)
                {
                    sb.AppendLine(de.Key + "=" + de.Value);
                }
            }
        }

        private void WriteMAP(HHP hhp, StringBuilder sb)
        {
            if (hhp.MappingIncludes.Count > 0 | hhp.Mappings.Count > 0)
            {
                sb.AppendLine("[MAP]");

                hhp.MappingIncludes.Sort();
                foreach (string include in hhp.MappingIncludes)
                {
                    sb.AppendLine("#include " + include);
                }
                foreach (DictionaryEntry de in hhp.Mappings)
                {
                    // Each mapping becomes a define line; for example, key IDH_START with value
                    // 1001 gives "#define IDH_START 1001".
                    sb.AppendLine("#define " + de.Key + " " + de.Value);
                }
            }
        }

        /// <summary>
        /// Text popup, info type and subset entries are written exactly as stored, one per line and
        /// without sorting.
        /// </summary>
        private void WriteTEXTPOPUPS(HHP hhp, StringBuilder sb)
        {
            if (hhp.TextPopups.Count > 0)
            {
                sb.AppendLine("[TEXT POPUPS]");
                foreach (string popup in hhp.TextPopups)
                {
                    sb.AppendLine(popup);
                }
            }
        }

        private void WriteINFOTYPES(HHP hhp, StringBuilder sb)
        {
            if (hhp.InfoTypes.Count > 0)
            {
                sb.AppendLine("[INFOTYPES]");
                foreach (string type in hhp.InfoTypes)
                {
                    sb.AppendLine(type);
                }
            }
        }

        private void WriteSUBSETS(HHP hhp, StringBuilder sb)
        {
            if (hhp.Subsets.Count > 0)
            {
                sb.AppendLine("[SUBSETS]");
                foreach (string subset in hhp.Subsets)
                {
                    sb.AppendLine(subset);
                }
            }
        }

    }
}
