// Stand-in for the Windows CDO mail component (ProgIds "CDO.Message" and "CDO.Configuration"),
// late-bound by ExceptionManager's CMailToProtocol. Send writes the composed message as an .eml
// file into a pickup folder: the environment variable CDO_PICKUP_FOLDER, else the appSettings key
// "CDO.PickupFolder", else <temp>/cdo-pickup.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace CDO
{
    [ComVisible(true), ProgId("CDO.Configuration")]
    public class Configuration
    {
        public Hashtable Fields { get; } = new Hashtable();
    }

    [ComVisible(true), ProgId("CDO.Message")]
    public class Message
    {
        readonly List<string> attachments = new List<string>();

        /// <summary>
        /// Stored but never read in this stub, which always writes an .eml file into PickupFolder.
        /// Real CDO reads the send method, the server and its other settings from these
        /// configuration fields, and sends through SMTP or a pickup directory.
        /// </summary>
        public object Configuration { get; set; }
        public string To { get; set; }
        public string CC { get; set; }
        public string BCC { get; set; }
        public string Subject { get; set; }
        public string HTMLBody { get; set; }

        public static string PickupFolder
        {
            get
            {
                string dir = Environment.GetEnvironmentVariable("CDO_PICKUP_FOLDER");
                if (string.IsNullOrEmpty(dir))
                    dir = ConfigurationManager.AppSettings["CDO.PickupFolder"];
                if (string.IsNullOrEmpty(dir))
                    dir = Path.Combine(Path.GetTempPath(), "cdo-pickup");
                return dir;
            }
        }

        public void AddAttachment(string file)
        {
            attachments.Add(file);
        }

        /// <summary>Writes the message as a MIME .eml file into the pickup folder and returns nothing.</summary>
        public void Send()
        {
            if (string.IsNullOrEmpty(To))
                throw new InvalidOperationException("At least one recipient is required.");
            string dir = PickupFolder;
            Directory.CreateDirectory(dir);
            string boundary = "=_cdo_" + Guid.NewGuid().ToString("N");
            var sb = new StringBuilder();
            sb.Append("From: ").Append(Environment.UserName + "@" + Environment.MachineName).Append("\r\n");
            sb.Append("To: ").Append(To).Append("\r\n");
            if (!string.IsNullOrEmpty(CC)) sb.Append("Cc: ").Append(CC).Append("\r\n");
            if (!string.IsNullOrEmpty(BCC)) sb.Append("Bcc: ").Append(BCC).Append("\r\n");
            sb.Append("Subject: ").Append(Subject ?? "").Append("\r\n");
            sb.Append("Date: ").Append(DateTime.Now.ToString("R")).Append("\r\n");
            sb.Append("MIME-Version: 1.0\r\n");
            sb.Append("Content-Type: multipart/mixed; boundary=\"").Append(boundary).Append("\"\r\n\r\n");
            sb.Append("--").Append(boundary).Append("\r\n");
            sb.Append("Content-Type: text/html; charset=utf-8\r\nContent-Transfer-Encoding: 8bit\r\n\r\n");
            sb.Append(HTMLBody ?? "").Append("\r\n");
            foreach (string file in attachments)
            {
                sb.Append("--").Append(boundary).Append("\r\n");
                sb.Append("Content-Type: application/octet-stream; name=\"").Append(Path.GetFileName(file)).Append("\"\r\n");
                sb.Append("Content-Transfer-Encoding: base64\r\nContent-Disposition: attachment\r\n\r\n");
                sb.Append(Convert.ToBase64String(File.ReadAllBytes(file), Base64FormattingOptions.InsertLineBreaks)).Append("\r\n");
            }
            sb.Append("--").Append(boundary).Append("--\r\n");
            File.WriteAllText(Path.Combine(dir, DateTime.Now.ToString("yyyyMMdd-HHmmss-") + Guid.NewGuid().ToString("N").Substring(0, 8) + ".eml"), sb.ToString(), new UTF8Encoding(false));
        }
    }
}
