/*
 * Checks reading, writing and creating .hhp project files, the project options file, and the
 * language and font lookups used with them. Each test works in its own random temporary folder
 * from NewDir, which the compiler tests call as well. The round-trip test reads a hand-written
 * project with HHPReader, writes it with HHPWriter and reads that copy again, so every assertion
 * covers both the reader and the writer.
 */
using System.Drawing;
using System.IO;
using System.Resources;
using HHPEditor;
using Xunit;

// HHPReader and HelpCaptureOptions share process-wide state: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace HHPEditor.Tests
{
    public class ProjectFileTests
    {
        /// <summary>
        /// Creates a folder with a random name under the system temp path and returns its path.
        /// Nothing in this class deletes it.
        /// </summary>
        internal static string NewDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void ReadWriteRoundTripKeepsOptionsWindowsFlagsFilesAliasAndMap()
        {
            string dir = NewDir();
            string hhp = Path.Combine(dir, "guide.hhp");
            // The input holds several cases the reader must handle: a ';' comment after the Title,
            // a Binary Index value that fails its check, a blank line before [WINDOWS], files out
            // of order, and #include lines in both [ALIAS] and [MAP].
            File.WriteAllText(hhp, "[OPTIONS]\nCompiled file=guide.chm\nBinary TOC=Yes\nAuto TOC=9\nDefault Font=Tahoma,10,0\nTitle=Guide ; comment\n" +
                "Language=0x407 German (Germany)\nBinary Index=maybe\n\n[WINDOWS]\n" +
                "main=\"Guide\",\"guide.hhc\",\"guide.hhk\",\"a.htm\",\"a.htm\",,,,,0x63520,250,0x10384e,[10,20,300,400],0x30000,,,,,,0\n" +
                "[FILES]\nb.htm\na.htm\n[ALIAS]\n#include alias.h\nIDH_A=a.htm\n[MAP]\n#include map.h\n#define IDH_A 100\n");

            HHP read = new HHPReader().Read(hhp);
            string copy = Path.Combine(dir, "copy.hhp");
            new HHPWriter().Write(read, copy);
            // Assertions read the copy rather than the first read, so a value lost by the writer
            // fails the test as well.
            HHP back = new HHPReader().Read(copy);

            Assert.Equal("guide.chm", back.Options.CompiledFile);
            Assert.True(back.Options.BinaryTOC);
            Assert.Equal((byte)9, back.Options.AutoTOC);
            Assert.Equal("Tahoma,10,0", back.Options.DefaultFont.ToString());
            Assert.Equal("Guide", back.Options.Title);
            // EnglishName is the name part of the Language line, after the hex code.
            Assert.Equal("German (Germany)", back.Options.EnglishName);
            Assert.Null(back.Options.BinaryIndex); // a value that fails its check is left out
            // The input has no Default Window line, yet main, the only window defined, comes back
            // as the default.
            Assert.Equal("main", back.Options.DefaultWindow);

            Window win = (Window)back.Windows["main"];
            // Comparing the ToString of the first read with that of the copy checks that the whole
            // window line survives writing.
            Assert.Equal(((Window)read.Windows["main"]).ToString(), win.ToString());
            Assert.Equal("0x63520", win.NavigationPaneStyles.ToString());
            Assert.True(win.NavigationPaneStyles.UseTriPaneWindow);
            Assert.Equal("0x10384e", win.ButtonsToShow.ToString());
            Assert.True(win.ButtonsToShow.Print);
            Assert.Equal(300, win.WindowPosition.Right);
            Assert.Equal(250, win.NavigationPaneWidth);

            // The files come back sorted, although the input listed b.htm first.
            Assert.Equal(new[] { "a.htm", "b.htm" }, back.Files.ToArray());
            Assert.Equal("a.htm", back.Aliases["IDH_A"]);
            Assert.Equal(new[] { "alias.h" }, back.AliasIncludes.ToArray());
            Assert.Equal(new[] { "map.h" }, back.MappingIncludes.ToArray());
            Assert.Equal("100", back.Mappings["IDH_A"]);
            Assert.Contains("#define IDH_A 100", File.ReadAllText(copy));
        }

        [Fact]
        public void CreatorWritesProjectFromTemplates()
        {
            string dir = NewDir();
            string hhp = Path.Combine(dir, "manual.hhp");
            string template = Path.Combine(dir, "template.txt");
            // The template text is the HhpTemplate string resource of the HHPEditor assembly. It
            // is written to a file because CreateNewHelpProjectFile takes a path.
            File.WriteAllText(template, new ResourceManager("HHPEditor.Properties.Resources", typeof(HHPCreator).Assembly).GetString("HhpTemplate"));

            HHPCreator creator = new HHPCreator(hhp);
            creator.Title = "The Manual";
            // The creator takes the language in its project-file form, built here from a numeric
            // LCID.
            creator.Language = new LcidLanguage(1031).HHPLanguageName;
            creator.DefaultFont = new Font(FontFamily.GenericSansSerif, 9.75f);
            // Besides manual.hhp, creation writes contents, index and .hproj files next to it,
            // each named after the project file, as the checks below show.
            Assert.True(creator.CreateNewHelpProjectFile(template));

            Assert.Contains("value=\"manual.html\"", File.ReadAllText(Path.Combine(dir, "manual.hhc")));
            Assert.Contains("<ul></ul>", File.ReadAllText(Path.Combine(dir, "manual.hhk")));
            Assert.Equal("strict", ConfigManager.Options.Open(Path.Combine(dir, "manual.hproj")).DocTypeConfig.DefaultDocType);

            HHP project = new HHPReader().Read(hhp);
            Assert.Equal("manual.chm", project.Options.CompiledFile);
            Assert.Equal("manual.hhc", project.Options.ContentsFile);
            Assert.Equal("The Manual", project.Options.Title);
            Assert.Equal("0x407 German (Germany)", project.Options.Language);
            Assert.Equal(FontFamily.GenericSansSerif.Name + ",9,0", project.Options.DefaultFont.ToString()); // the size is cut to whole points
            Assert.Equal("The Manual", ((Window)project.Windows["main"]).TitleBar);
            Assert.Equal(new[] { "manual.html" }, project.Files.ToArray());
        }

        [Fact]
        public void ProjectOptionsFileIsCreatedFromTheResourceAndRead()
        {
            // The folder and name must be set before the defaults are read, because the options
            // file is then expected in that folder as opts.hproj.
            HelpCaptureOptions.ProjectFolder = NewDir();
            HelpCaptureOptions.ProjectName = "opts";
            Assert.True(HelpCaptureOptions.DefaultUseXhtml);
            Assert.Equal("strict", HelpCaptureOptions.DefaultDocType);
            Assert.True(File.Exists(Path.Combine(HelpCaptureOptions.ProjectFolder, "opts.hproj")));
        }

        [Fact]
        public void LanguageAndFontLookups()
        {
            // The hex code at the front of the name is parsed as a number, so 0x411 gives LCID
            // 1041. EnglishNameNoRegion drops the region in parentheses.
            LcidLanguage lang = new LcidLanguage("0x411 Japanese (Japan)", true);
            Assert.Equal(1041, lang.LCID);
            Assert.Equal("Japanese", lang.EnglishNameNoRegion);
            Assert.Equal(932, lang.LanguageEncoding.CodePage);
            // In the other direction, a plain English name yields the form with the hex code in
            // front.
            Assert.Equal("0x407 German (Germany)", new LcidLanguage("German (Germany)").HHPLanguageName);
            Assert.Contains("MS Gothic", new LanguageFonts("Japanese", true).Fonts);
            // For German the font list still has entries, but the first one is an empty string.
            Assert.Equal("", new LanguageFonts("German", true).Fonts[0]);
        }
    }
}
