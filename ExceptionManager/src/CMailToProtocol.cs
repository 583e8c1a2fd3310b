/*
 * Sends a report by email, first through late-bound CDO COM objects and, if any step of that
 * throws, by opening a mailto: link with the shell so the default mail client shows a prefilled
 * message. Callers set the write-only address, subject and body properties and add attachment
 * paths, then call Send. Only the CDO path uses attachments; the mailto path carries addresses,
 * subject and body, percent-encoded and cut to about 2000 characters.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ExceptionManager
{
    class CMailToProtocol
    {
        #region Module - Private
        const string mcstrModuleName = "CMailToProtocol";
        
        string mstrAddrTo;
        string mstrAddrCC;
        string mstrAddrBCC;
        string mstrSubject;
        string mstrBodyText;
        /// <summary>
        /// VB Collection of attachment paths; it is 1-based, which the loop in SendMailByCDO relies
        /// on.
        /// </summary>
        Collection mcolAttachments;
        /// <summary>
        /// True by default; when the mailto text is truncated it also drops the partial last line.
        /// </summary>
        bool mfTruncateUntilLastVbCrlf;
        #endregion

        #region ShellExecute
        /// <summary>
        /// ANSI ShellExecute with by-reference string marshaling; it opens the mailto: URI with
        /// whatever handler the system has registered.
        /// </summary>
        [DllImport("shell32.dll", EntryPoint = "ShellExecuteA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        static extern int ShellExecute
            (int hwnd,
            [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpOperation,
            [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpFile,
            [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpParameters,
            [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpDirectory,
            int nShowCmd);
        #endregion

        #region Constructors
        /// <summary>
        /// Attachments start empty and line-based truncation starts on.
        /// </summary>
        public CMailToProtocol() : base()
        {
            mcolAttachments = new Collection();
            mfTruncateUntilLastVbCrlf = true;
        }
        #endregion
        #region Properties - Internal
        internal string AddrTo
        {
            set
            {
                mstrAddrTo = value;
            }
        }

        internal string AddrCC
        {
            set
            {
                mstrAddrCC = value;
            }
        }

        internal string AddrBCC
        {
            set
            {
                mstrAddrBCC = value;
            }
        }

        internal string Subject
        {
            set
            {
                mstrSubject = value;
            }
        }

        internal string BodyText
        {
            set
            {
                mstrBodyText = value;
            }
        }

        internal bool TruncateUntilLastVbCrlf
        {
            set
            {
                mfTruncateUntilLastVbCrlf = value;
            }
        }
        #endregion
        #region Functions - Internal
        /// <summary>
        /// Paths are stored as given; whether the file exists is checked only when CDO sends.
        /// </summary>
        internal void AddAttachment(string strAttachment)
        {
            mcolAttachments.Add(strAttachment);
        }
        #endregion
        #region Functions - Public
        // ============================================================================
        // 'Send' accepts no parameters and sends a mail message, first through CDO
        // and otherwise by launching the client's default mail agent.
        // 
        // The following properties must be set before calling this function:
        // AddrTo
        // Subject
        // BodyText
        // 
        // Attachments that do not exist in the file system are skipped.
        // 
        // Returns: TRUE   - Success
        //          FALSE  - Failure
        // ============================================================================
        public bool Send()
        {
            // A successful CDO send shows a confirmation naming the recipient and skips the mailto
            // path entirely.
            if (SendMailByCDO())
            {
                // Let the user know it was sent
                Utils.ShowMessage("The report has been sent to " + mstrAddrTo, AppSettings.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
                return true;
            }
            else
            {
                string strCommandLine;
                var _with1 = this;
                // In the subject and body, '%' (first), '&', '#', '?', CRLF and spaces are
                // percent-encoded, so the mail client reads them back as the text.
                strCommandLine = "mailto:" + _with1.mstrAddrTo + "?";
                // CC and BCC addresses are appended without encoding, each followed by "&".
                if (Strings.Len(_with1.mstrAddrCC) > 0)
                    strCommandLine = strCommandLine + "CC=" + _with1.mstrAddrCC + "&";
                if (Strings.Len(_with1.mstrAddrBCC) > 0)
                    strCommandLine = strCommandLine + "BCC=" + _with1.mstrAddrBCC + "&";
                // '%' is replaced first so the '%' signs added by later replacements are not
                // encoded again; "50% & up" becomes "50%25%20%26%20up". The encoded text
                // overwrites the stored subject and body, so a second call to Send would start
                // from already encoded text.
                _with1.mstrSubject = Strings.Replace(_with1.mstrSubject, "%", "%25");
                _with1.mstrSubject = Strings.Replace(_with1.mstrSubject, "&", "%26");
                _with1.mstrSubject = Strings.Replace(_with1.mstrSubject, "#", "%23");
                _with1.mstrSubject = Strings.Replace(_with1.mstrSubject, "?", "%3f");
                _with1.mstrSubject = Strings.Replace(_with1.mstrSubject, "\r\n", "%0d%0a");
                _with1.mstrSubject = Strings.Replace(_with1.mstrSubject, " ", "%20");
                strCommandLine = strCommandLine + "Subject=" + _with1.mstrSubject + "&";
                _with1.mstrBodyText = Strings.Replace(_with1.mstrBodyText, "%", "%25");
                _with1.mstrBodyText = Strings.Replace(_with1.mstrBodyText, "&", "%26");
                _with1.mstrBodyText = Strings.Replace(_with1.mstrBodyText, "#", "%23");
                _with1.mstrBodyText = Strings.Replace(_with1.mstrBodyText, "?", "%3f");
                _with1.mstrBodyText = Strings.Replace(_with1.mstrBodyText, "\r\n", "%0d%0a");
                _with1.mstrBodyText = Strings.Replace(_with1.mstrBodyText, " ", "%20");
                strCommandLine = strCommandLine + "Body=" + _with1.mstrBodyText;

                // Truncate message to 2K as some e-mail clients will not accept the entire body if this is exceeded
                if (Strings.Len(strCommandLine) > 2000)
                {
                    // A link longer than 2000 characters is cut to 2000 and "..." is appended,
                    // giving 2003 characters.
                    strCommandLine = Strings.Left(strCommandLine, 2000) + "...";
                    if (mfTruncateUntilLastVbCrlf)
                    {
                        // Scans backwards for the last encoded line break; if none is found the
                        // hard 2000-character cut stays.
                        for (int i = Strings.Len(strCommandLine); i >= 1; i += -1)
                        {
                            // Ignore any partial text beyond last vbCrLf
                            if (Strings.Mid(strCommandLine, i, 6) == "%0d%0a")
                            {
                                // i is the position of the '%' that starts "%0d%0a", so i + 5
                                // keeps the whole sequence before "..." is appended; a break
                                // starting at 1990 keeps 1995 characters plus "...".
                                strCommandLine = Strings.Left(strCommandLine, i + 5) + "...";
                                break;
                            }
                        }
                    }
                }

                int hwnd = 0;
                string lpOperation = null;
                string lpParameters = null;
                string lpDirectory = null;
                // A null operation uses the default verb for the URI, and 1 asks for a normal
                // window.
                int ret = ShellExecute(hwnd, ref lpOperation, ref strCommandLine, ref lpParameters, ref lpDirectory, 1);
                // Success is reported only for a return value of at least 42.
                return (ret >= 42);
            }
        }
        // ============================================================================
        // 'SendMailByCDO' uses CDO services as opposed to mailto protocol.
        // ----------------------------------------------------------------------------
        bool SendMailByCDO()
        {
            object oMessage, oConfiguration, oFields;
            bool SendMailByCDORet = default;
            string strMsg;
            int I;
            Exception ex = default;
            int lErl = default;
            try
            {
                // lErl records the step reached before each late-bound call; it is set but only
                // kept in this method.
                lErl = 1000;
                oMessage = Interaction.CreateObject("CDO.Message", "");
                lErl = 1010;
                oConfiguration = Interaction.CreateObject("CDO.Configuration", "");
                lErl = 1020;
                // The configuration's Fields are fetched but not changed, so CDO runs with its
                // default configuration.
                oFields = NewLateBinding.LateGet(oConfiguration, null, "Fields", new object[] { }, null, null, null);
                lErl = 1030;
                NewLateBinding.LateSet(oMessage, null, "Configuration", new object[] { oConfiguration }, null, null);
                lErl = 1040;
                strMsg = mstrAddrTo;
                if (Strings.Len(strMsg) != 0)
                {
                    NewLateBinding.LateSet(oMessage, null, "To", new object[] { strMsg }, null, null);
                }
                lErl = 1050;
                strMsg = mstrAddrCC;
                if (Strings.Len(strMsg) != 0)
                {
                    NewLateBinding.LateSet(oMessage, null, "CC", new object[] { strMsg }, null, null);
                }
                lErl = 1060;
                strMsg = mstrAddrBCC;
                if (Strings.Len(strMsg) != 0)
                {
                    NewLateBinding.LateSet(oMessage, null, "BCC", new object[] { strMsg }, null, null);
                }
                lErl = 1070;
                strMsg = mstrSubject;
                if (Strings.Len(strMsg) != 0)
                {
                    NewLateBinding.LateSet(oMessage, null, "Subject", new object[] { strMsg }, null, null);
                }
                // CRLFs become <br> because the body is sent as HTMLBody, not as plain text.
                strMsg = Strings.Replace(mstrBodyText, "\r\n", "<br>");
                lErl = 1080;
                if (Strings.Len(strMsg) != 0)
                {
                    NewLateBinding.LateSet(oMessage, null, "HTMLBody", new object[] { strMsg }, null, null);
                }
                lErl = 1090;
                if (mcolAttachments.Count != 0)
                {
                    lErl = 1100;
                    // Runs from 1 to Count because the collection is 1-based; empty entries and
                    // paths that do not exist are skipped.
                    for (I = 1; I <= mcolAttachments.Count; I++)
                    {
                        strMsg = mcolAttachments[I].ToString();
                        if (Strings.Len(strMsg) != 0)
                        {
                            if (File.Exists(strMsg))
                            {
                                lErl = 1110;
                                var tmpObj = new object[] { strMsg };
                                var copyBack = new bool[] { true };
                                // Late-bound call with copy-back for the argument, so a value
                                // changed by the COM method is written back into strMsg.
                                NewLateBinding.LateCall(oMessage, null, "AddAttachment", tmpObj, null, null, copyBack, true);
                                if (copyBack[0])
                                    strMsg = (string)(Microsoft.VisualBasic.CompilerServices.Conversions.ChangeType(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(tmpObj[0]), typeof(string)));
                            }
                        }
                    }
                }
                lErl = 1120;
                // Any exception from object creation through this call lands in the catch, so the
                // result is false and Send falls back to mailto.
                NewLateBinding.LateCall(oMessage, null, "Send", new object[] { }, null, null, null, true);
                oMessage = null;
                SendMailByCDORet = true;
            }
            catch (Exception ex1)
            {
                ex = ex1;
                // The exception is kept in a local only; the caller sees just false.
                SendMailByCDORet = false;
            }

            return SendMailByCDORet;
        }
        #endregion
    }
}
