/*
 * Checks License against a licenses.xml in a fresh temp folder. With no file, a known program gets
 * a trial that is written to the file and honoured on the next start. A stored expired trial or a
 * blocked code is refused, and so is a wrong code passed to SetLicense.
 */
using System.IO;
using hgLicense;
using Xunit;

namespace hgLicense.Tests
{
    public class LicenseTests
    {
        private static string NewLicenseFile(string content)
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "licenses.xml");
            // Null content leaves the file absent, the case in which a trial is created.
            if (content != null)
                File.WriteAllText(file, content);
            return file;
        }

        private static License ForHelpEditor(string file)
        {
            return new License { LicenseFile = file, Program = License.ProgramHelpEditor };
        }

        [Fact]
        public void NewLicenseFileGivesATrialForAKnownProgram()
        {
            string file = NewLicenseFile(null);
            License license = ForHelpEditor(file);

            Assert.True(license.IsLicensed());
            Assert.StartsWith("Trial Until ", license.LicensedTo);
            Assert.Contains("Trial Until", File.ReadAllText(file));
            // The stored trial is honoured on the next start.
            Assert.True(ForHelpEditor(file).IsLicensed());
        }

        /// <summary>
        /// The first case is a trial past its end, refused with "Trial expired"; the second only
        /// checks that the code is refused.
        /// </summary>
        [Theory]
        [InlineData("Trial Until 20-01-01", "HGHE4TPS1HLPGNxyz==", "Trial expired")]
        [InlineData("Somebody", "hacked", null)]
        public void ExpiredTrialAndBlockedCodeAreRefused(string licensedTo, string code, string error)
        {
            string file = NewLicenseFile("<?xml version=\"1.0\"?><licenses><license product=\"BrireRen\" licensedto=\""
                + licensedTo + "\" licensecode=\"" + code + "\" /></licenses>");
            License license = ForHelpEditor(file);

            Assert.False(license.IsLicensed());
            if (error != null)
                Assert.Equal(error, license.ErrorString);
        }

        [Theory]
        [InlineData("no separators")]
        [InlineData("HGHE4TPS1HLPGNwrongcode==")]
        public void SetLicenseWithAWrongCodeIsNotLicensed(string code)
        {
            string file = NewLicenseFile(null);
            License license = ForHelpEditor(file);

            Assert.False(license.SetLicense("Somebody", code));
            Assert.Equal("Invalid license", license.ErrorString);
            // The name must not reach the file, whether or not the file exists.
            Assert.False(File.Exists(file) && File.ReadAllText(file).Contains("Somebody"));
        }
    }
}
