using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;

namespace ExceptionManager
{
    /// <summary>
    /// Reports exceptions: builds a report, writes it to a file in the exception log folder and,
    /// when the option is on, to the event log, and shows it in a dialog that can mail it to
    /// EmailTo. The options come from the UnhandledExceptionManager section of the options file.
    /// </summary>
    public static class UnhandledExceptionManager
    {
        #region Module - Private
        static bool _blnDisplayDialog = true;
        static string _strExtraInfo = string.Empty;
        static bool _blnHandlerAdded;
        #endregion

        #region Properties - Public
        /// <summary>
        /// When set, ExceptionHandler shows the report in a dialog before it returns.
        /// </summary>
        public static bool DisplayDialog
        {
            get { return _blnDisplayDialog; }
            set { _blnDisplayDialog = value; }
        }

        /// <summary>
        /// Added to the next report only; ExceptionHandler clears it afterwards.
        /// </summary>
        public static string ExtraInfo
        {
            get { return _strExtraInfo; }
            set { _strExtraInfo = value ?? string.Empty; }
        }
        #endregion

        #region Functions - Public
        /// <summary>
        /// Routes the unhandled exceptions of the Windows Forms thread and of the application domain
        /// to the handler. Call it before any window is created. With IgnoreDebug on and a
        /// debugger attached, nothing is hooked so the debugger sees the exceptions.
        /// </summary>
        public static void AddHandler()
        {
            if (_blnHandlerAdded)
                return;
            if (Debugger.IsAttached && AppSettings.GetUnhandledExceptionBooleanOption("IgnoreDebug", false))
                return;
            try
            {
                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
            }
            catch (InvalidOperationException)
            {
                // A window already exists: the thread's handler still catches what reaches it.
            }
            Application.ThreadException += ThreadExceptionHandler;
            AppDomain.CurrentDomain.UnhandledException += UnhandledExceptionHandler;
            _blnHandlerAdded = true;
        }

        /// <summary>
        /// Builds the report, logs it to a file and to the event log (when the option is on) and
        /// shows it when DisplayDialog is set. ex may be null. Never throws; returns the log file
        /// path ("" when none could be written).
        /// </summary>
        public static string ExceptionHandler(Exception ex, string whatHappened, string howUserAffected, string whatUserCanDo)
        {
            string strReport = string.Empty;
            string strLogFile = string.Empty;
            try
            {
                strReport = BuildReport(ex, whatHappened, howUserAffected, whatUserCanDo, _strExtraInfo);
                strLogFile = WriteLogFile(strReport);
                if (AppSettings.GetUnhandledExceptionBooleanOption("LogToEventLog", true))
                    WriteEventLog(strReport);
                if (_blnDisplayDialog)
                {
                    using (var dlg = new ExceptionDialog(whatHappened, howUserAffected, whatUserCanDo, strReport, strLogFile))
                        dlg.ShowDialog();
                }
            }
            catch (Exception exHandler)
            {
                // The handler must not fail its caller; the trace keeps what went wrong.
                Trace.WriteLine("ExceptionManager: " + exHandler);
            }
            finally
            {
                _strExtraInfo = string.Empty;
            }
            return strLogFile;
        }
        #endregion

        #region Functions - Internal
        /// <summary>
        /// Mails the report to EmailTo through CMailToProtocol, with the log file attached.
        /// </summary>
        internal static bool SendReport(string strReport, string strLogFile)
        {
            // CreateObject("CDO.Message") finds only loaded classes: load the CDO assembly first.
            GC.KeepAlive(typeof(CDO.Message).Assembly);
            var objMail = new CMailToProtocol();
            objMail.AddrTo = AppSettings.EmailTo;
            objMail.Subject = "Error report: " + ApplicationName();
            objMail.BodyText = strReport;
            objMail.AddAttachment(strLogFile);
            return objMail.Send();
        }

        internal static string ApplicationName()
        {
            string strName = AppSettings.ParentAppProduct;
            return string.IsNullOrEmpty(strName) ? AppSettings.AppTitle : strName;
        }
        #endregion

        #region Functions - Private
        static void ThreadExceptionHandler(object sender, ThreadExceptionEventArgs e)
        {
            HandleUnhandledException(e.Exception);
        }

        static void UnhandledExceptionHandler(object sender, UnhandledExceptionEventArgs e)
        {
            HandleUnhandledException(e.ExceptionObject as Exception);
        }

        static void HandleUnhandledException(Exception ex)
        {
            bool blnKill = AppSettings.GetUnhandledExceptionBooleanOption("KillAppOnException", true);
            string strApp = ApplicationName();
            _blnDisplayDialog = true;
            ExceptionHandler(ex,
                "There was an unexpected error in " + strApp + ". This may be due to a programming bug.",
                blnKill ? "When you click OK, " + strApp + " will close." : "The action you requested was not performed.",
                blnKill ? "Restart " + strApp + ", and try repeating your last action. Try alternative methods of performing the same action."
                        : "Try repeating your last action. Try alternative methods of performing the same action.");
            if (blnKill)
                Environment.Exit(1);
        }

        static string BuildReport(Exception ex, string whatHappened, string howUserAffected, string whatUserCanDo, string extraInfo)
        {
            var sb = new StringBuilder();
            sb.AppendLine("What happened:");
            sb.AppendLine(whatHappened);
            sb.AppendLine();
            sb.AppendLine("How this will affect you:");
            sb.AppendLine(howUserAffected);
            sb.AppendLine();
            sb.AppendLine("What you can do about it:");
            sb.AppendLine(whatUserCanDo);
            string strContact = AppSettings.GetUnhandledExceptionStringOption("ContactInfo", string.Empty);
            if (strContact.Length > 0)
            {
                sb.AppendLine();
                sb.AppendLine("Contact:");
                sb.AppendLine(strContact);
            }
            if (!string.IsNullOrEmpty(extraInfo))
            {
                sb.AppendLine();
                sb.AppendLine("More information:");
                sb.AppendLine(extraInfo);
            }
            sb.AppendLine();
            sb.AppendLine("Date and Time:         " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            sb.AppendLine("Machine Name:          " + Environment.MachineName);
            sb.AppendLine("Current User:          " + Environment.UserName);
            sb.AppendLine("Operating System:      " + Environment.OSVersion);
            sb.AppendLine("Runtime Version:       " + AppSettings.RuntimeVersion);
            sb.AppendLine("Application Domain:    " + AppDomain.CurrentDomain.FriendlyName);
            sb.AppendLine("Application:           " + ApplicationName());
            sb.AppendLine("Handler Assembly:      " + AppSettings.AppFullName);
            sb.AppendLine("Handler Version:       " + AppSettings.AppVersion);
            sb.AppendLine("Handler Build Date:    " + AppSettings.AppBuildDate);
            sb.AppendLine("Handler Path:          " + AppSettings.AppPath);
            int intLevel = 0;
            for (Exception objEx = ex; objEx != null; objEx = objEx.InnerException, intLevel++)
            {
                sb.AppendLine();
                sb.AppendLine(intLevel == 0 ? "Exception:" : "Inner Exception " + intLevel + ":");
                sb.AppendLine("Exception Type:        " + objEx.GetType().FullName);
                sb.AppendLine("Exception Message:     " + objEx.Message);
                sb.AppendLine("Exception Source:      " + objEx.Source);
                sb.AppendLine("Exception Target Site: " + (objEx.TargetSite == null ? string.Empty : objEx.TargetSite.Name));
                sb.AppendLine("Stack Trace:");
                sb.AppendLine(objEx.StackTrace);
            }
            // CRLF throughout, as the mail body turns CRLF into line breaks.
            return Regex.Replace(sb.ToString(), "\r?\n", "\r\n");
        }

        static string WriteLogFile(string strReport)
        {
            try
            {
                string strFile = Path.Combine(AppSettings.ExceptionLogFolder(),
                    "exception-" + DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") + "-" + Guid.NewGuid().ToString("N").Substring(0, 6) + ".log");
                File.WriteAllText(strFile, strReport, Encoding.UTF8);
                return strFile;
            }
            catch (Exception ex)
            {
                Trace.WriteLine("ExceptionManager: log file not written: " + ex.Message);
                return string.Empty;
            }
        }

        static void WriteEventLog(string strReport)
        {
            try
            {
                // The event log keeps at most 32766 characters per entry.
                if (strReport.Length > 32000)
                    strReport = strReport.Substring(0, 32000);
                EventLog.WriteEntry(ApplicationName(), strReport, EventLogEntryType.Error);
            }
            catch (Exception ex)
            {
                // No event source, no rights, or no event log on this system: the file log stands.
                Trace.WriteLine("ExceptionManager: event log not written: " + ex.Message);
            }
        }
        #endregion
    }
}
