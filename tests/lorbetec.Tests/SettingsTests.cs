/*
 * Saves settings to a file in a fresh temp folder, reads them through a second instance, and
 * checks that only the values saved with true come back.
 */
using System.IO;
using Xunit;

namespace lorbetec.Tests
{
    public class SettingsTests
    {
        [Fact]
        public void SavedSettingsAreReadBack()
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "settings.dat");
            try
            {
                Settings settings = new Settings(file);
                settings.SaveSetting("Width", 420, true);
                settings.SaveSetting("LastFile", @"C:\help\index.htm", true);
                settings.SaveSetting("Session", "not kept", false);
                settings.SaveSettings();

                Settings read = new Settings(file);
                // Saved as "Width" but found as "width", so the lookup ignores case.
                Assert.Equal(420, read.GetSetting("width", 0));
                Assert.Equal(@"C:\help\index.htm", read.GetSetting("LastFile", ""));
                // Saved with false, so the default comes back.
                Assert.Equal("default", read.GetSetting("Session", "default"));
            }
            finally
            {
                if (File.Exists(file)) Directory.Delete(Path.GetDirectoryName(file), true);
            }
        }
    }
}
