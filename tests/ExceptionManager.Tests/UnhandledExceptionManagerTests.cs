/*
 * Tests the exception manager twice. With no dialog, it must write a log into the configured log
 * folder holding the three texts, the extra info and the exception, and it must leave ExtraInfo
 * empty. With the dialog shown, a timer presses Send Report and closes whatever opens, and one
 * .eml addressed to the configured recipient must appear in the folder named by CDO_PICKUP_FOLDER.
 * TopForm tracks the form that last got a message, so the timer can reach the message box.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ExceptionManager.Tests
{
    public class UnhandledExceptionManagerTests
    {
        // The options file and the log folder go to a fresh per-user folder (ApplicationData under Mono).
        static UnhandledExceptionManagerTests()
        {
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "em-tests-" + Guid.NewGuid().ToString("N")));
        }

        [Fact]
        public void ExceptionHandler_WritesLogWithTextsAndExtraInfo()
        {
            UnhandledExceptionManager.DisplayDialog = false;
            UnhandledExceptionManager.ExtraInfo = "LicensedCode: ****";
            string log = UnhandledExceptionManager.ExceptionHandler(new InvalidOperationException("boom"), "It broke.", "Nothing saved.", "Try again.");

            Assert.Equal(AppSettings.ExceptionLogFolder(), Path.GetDirectoryName(log));
            string text = File.ReadAllText(log);
            foreach (string s in new[] { "It broke.", "Nothing saved.", "Try again.", "LicensedCode: ****", "System.InvalidOperationException", "boom" })
                Assert.Contains(s, text);
            Assert.Equal("", UnhandledExceptionManager.ExtraInfo);
        }

        [Fact]
        public void SendReportButton_LeavesMailForEmailToInPickupFolder()
        {
            string pickup = Path.Combine(Path.GetTempPath(), "em-pickup-" + Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("CDO_PICKUP_FOLDER", pickup);
            // Presses "Send Report" in the report dialog, then closes the "sent" message and the dialog.
            var top = new TopForm();
            Application.AddMessageFilter(top);
            // Each tick does one step on the UI thread while the dialog is modal: it presses Send
            // while that button is enabled; otherwise it closes the last form that got a message
            // if that form is not the dialog; otherwise it closes the dialog.
            var timer = new Timer { Interval = 300 };
            timer.Tick += (s, e) =>
            {
                Form dlg = Application.OpenForms.Cast<Form>().FirstOrDefault();
                var send = (Button)dlg?.Controls["btnSend"];
                if (send != null && send.Enabled)
                    dlg.BeginInvoke(new Action(send.PerformClick));
                else if (top.Last != null && top.Last != dlg && !top.Last.IsDisposed)
                    top.Last.Close();
                else
                    dlg?.Close();
            };
            timer.Start();
            UnhandledExceptionManager.DisplayDialog = true;
            // Returns only once the timer has closed the dialog; the null exception still yields a
            // mail holding the texts.
            UnhandledExceptionManager.ExceptionHandler(null, "Mail me.", "Nothing lost.", "Send it.");
            timer.Dispose();
            Application.RemoveMessageFilter(top);

            // Single fails unless exactly one mail was left.
            string mail = File.ReadAllText(Directory.GetFiles(pickup, "*.eml").Single());
            Assert.Contains("To: " + AppSettings.EmailTo, mail);
            Assert.Contains("Mail me.", mail);
        }
    }

    /// <summary>Remembers the last form a message went to (the message box is not in OpenForms under Mono).</summary>
    class TopForm : IMessageFilter
    {
        public Form Last;

        public bool PreFilterMessage(ref Message m)
        {
            Form f = Control.FromHandle(m.HWnd)?.FindForm();
            if (f != null)
                Last = f;
            // False lets every message go on to its window; the filter only watches.
            return false;
        }
    }
}
