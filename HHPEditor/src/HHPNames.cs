/*
 * Maps each Options value to the key text that HHPWriter writes on the left of an option line in
 * the [OPTIONS] section of a .hhp file.
 */
using System;

namespace HHPEditor
{
    internal static class HHPNames
    {
        /// <summary>
        /// Values with a case here get a spaced, mixed-case key. Any other value, such as
        /// Options.Language, Options.Title or Options.PREFIX, falls to the default and is written
        /// under its enum name unchanged, so renaming such an enum member changes the text written
        /// to the file.
        /// </summary>
        public static string OptionString(Options option)
        {
            //Return the parameterized names of the options
            switch (option)
            {

                case Options.AutoIndex:
                    return "Auto Index";

                case Options.AutoTOC:
                    return "Auto TOC";

                case Options.BinaryIndex:
                    return "Binary Index";

                case Options.BinaryTOC:
                    return "Binary TOC";


                case Options.CompiledFile:
                    return "Compiled file";

                case Options.ContentsFile:
                    return "Contents file";

                case Options.CreateCHIFile:
                    return "Create CHI file";

                case Options.DefaultFont:
                    return "Default Font";

                case Options.DefaultWindow:
                    return "Default Window";

                case Options.DefaultTopic:
                    return "Default topic";

                case Options.DisplayCompileNotes:
                    return "Display compile notes";

                case Options.DisplayCompileProgress:
                    return "Display compile progress";

                case Options.EnhancedDecompilation:
                    return "Enhanced decompilation";

                case Options.ErrorLogFile:
                    return "Error log file";

                case Options.FullTextSearchStopListFile:
                    return "Full text search stop list file";

                // This key is hyphenated while the stop list key above is not; both texts are
                // written to the file exactly as given.
                case Options.FullTextSearch:
                    return "Full-text search";

                case Options.IndexFile:
                    return "Index file";

                case Options.SampleStagingPath:
                    return "Sample Staging Path";

                case Options.SampleListFile:
                    return "Sample list file";

                case Options.CustomTab:
                    return "Custom tab";

                default:
                    return option.ToString();
            }
        }

    }
}
