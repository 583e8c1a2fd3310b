/*
 * Checks that Options.Open on a missing file creates it with each listed section and the default
 * file name, and that a saved EmailTo reads back through a second Open.
 */
using System.IO;
using ConfigManager;
using Xunit;

namespace ConfigManager.Tests
{
    public class OptionsTests
    {
        [Fact]
        public void OpenOnNewFileWritesSectionsWithDefaultsAndSavedValueReadsBack()
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "options.config");

            Options options = Options.Open(file);
            Assert.True(File.Exists(file));
            string text = File.ReadAllText(file);
            foreach (string section in new[] { "Hotkeys", "ImageSize", "Editors", "UnhandledExceptionManager", "General", "Storing", "DocType", "HelpEditorServer" })
                Assert.Contains("<" + section, text);
            Assert.Equal(Options.DefaultFileName_TopObjectName, options.StoringConfig.DefaultFileName);

            options.UnhandledExceptionManagerConfig.EmailTo = "support@example.org";
            options.Save(file);
            // A fresh Open parses the saved file, so both the write and the read are covered.
            Assert.Equal("support@example.org", Options.Open(file).UnhandledExceptionManagerConfig.EmailTo);
        }
    }
}
