/*
 * Checks that installing writes the path of HelpEditor.exe, beside the action's assembly, into
 * HelpEditorLocation.txt in a per-user BrireRen folder and copies a script containing
 * location.replace there as jsopenframe.txt. It also checks that uninstalling with an empty state
 * removes the location file but keeps the script.
 */
using System;
using System.Collections;
using System.IO;
using BrireRenCustomAction;
using Xunit;

namespace BrireRenCustomAction.Tests
{
    public class HelpEditorInstallerTests
    {
        [Fact]
        public void InstallWritesLocationAndCopiesScriptUninstallRemovesLocation()
        {
            string home = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            string oldConfig = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home);
            try
            {
                // Resolved after XDG_CONFIG_HOME is set, so on Linux this folder lies under the
                // random temporary home.
                string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BrireRen");
                string actionFolder = Path.GetDirectoryName(typeof(HelpEditorInstaller).Assembly.Location);
                IDictionary state = new Hashtable();

                new HelpEditorInstaller().Install(state);

                string location = Path.Combine(folder, "HelpEditorLocation.txt");
                Assert.Equal(Path.Combine(actionFolder, "HelpEditor.exe"), File.ReadAllText(location));
                Assert.Contains("location.replace(\"", File.ReadAllText(Path.Combine(folder, "jsopenframe.txt")));

                // Mono keeps no install state: Uninstall gets an empty one.
                new HelpEditorInstaller().Uninstall(new Hashtable());
                Assert.False(File.Exists(location));
                Assert.True(File.Exists(Path.Combine(folder, "jsopenframe.txt")));
            }
            finally
            {
                // Puts the variable back, null included, so later tests see the user's own
                // folders.
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", oldConfig);
            }
        }
    }
}
