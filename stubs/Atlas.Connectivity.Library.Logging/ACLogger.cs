// Stand-in for the maker's Atlas.Connectivity.Library.Logging library, which is not in the
// repository. It reads Atlas.Connectivity.Library.Logging.dll.config beside the programs: each
// category source names its listeners; a listener with a fileName appends one line per entry to
// that file (a "Csv" listener the message alone), the "Email Trace Listener" sends mail.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Xml;

namespace Atlas.Connectivity.Library.Logging
{
    public class ACLogger
    {
        public enum LogCategory { General, Important }

        public enum Events { ServiceEventError = 9100, TransferLog = 9101 }

        /// <summary>Columns of a log file line, tab-separated; the message comes last between braces.</summary>
        private const string Delimiter = "\t";

        private static readonly object sync = new object();
        private static ACLogger instance;
        private static string productName = string.Empty;
        private static string emailSubject = string.Empty;
        private readonly XmlDocument config = new XmlDocument();

        private ACLogger()
        {
            config.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Atlas.Connectivity.Library.Logging.dll.config"));
        }

        public static ACLogger Log()
        {
            lock (sync)
                return instance ?? (instance = new ACLogger());
        }

        public static void Log(string product, string subject)
        {
            productName = product;
            emailSubject = subject;
            ReInitializeLog();
        }

        public static void ReInitializeLog()
        {
            lock (sync)
                instance = new ACLogger();
        }

        /// <summary>category is any enum or text naming a category source (General, Important, CsvLog).</summary>
        public void Write(string message, object category, int priority, int eventId, TraceEventType severity, string title, IDictionary<string, object> properties)
        {
            var categories = new List<string> { Convert.ToString(category) };
            if (categories[0] == LogCategory.Important.ToString())
                categories.Add("importantemail");
            lock (sync)
            {
                foreach (XmlElement listener in categories.SelectMany(ListenersOf).Distinct())
                {
                    string fileName = listener.GetAttribute("fileName");
                    if (fileName != string.Empty)
                    {
                        string line = listener.GetAttribute("name").Contains("Csv") ? message : FormatLine(message, eventId, severity, title, properties);
                        string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName);
                        Directory.CreateDirectory(Path.GetDirectoryName(path));
                        File.AppendAllText(path, line + Environment.NewLine);
                    }
                    else if (listener.GetAttribute("smtpServer") != string.Empty)
                        SendMail(listener, message, title);
                }
            }
        }

        private IEnumerable<XmlElement> ListenersOf(string category)
        {
            var names = config.SelectNodes("//categorySources/add[@name='" + category + "']/listeners/add").Cast<XmlElement>().Select(n => n.GetAttribute("name"));
            return config.SelectNodes("//loggingConfiguration/listeners/add").Cast<XmlElement>().Where(l => names.Contains(l.GetAttribute("name")));
        }

        private static string FormatLine(string message, int eventId, TraceEventType severity, string title, IDictionary<string, object> properties)
        {
            Func<string, string> property = key => properties != null && properties.ContainsKey(key) ? WebUtility.HtmlDecode(Convert.ToString(properties[key])) : string.Empty;
            string eventCode = severity <= TraceEventType.Error ? "Exception" : severity == TraceEventType.Warning ? "Warning" : "Information";
            string[] columns =
            {
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"), eventCode, property("Severity"), property("TransferMode"),
                property("Shuttle"), property("ProcessName"), eventId.ToString(), title ?? string.Empty,
                "{" + (message ?? string.Empty).TrimEnd().Replace("\r\n", " ").Replace('\n', ' ').Replace('\t', ' ') + "}"
            };
            return string.Join(Delimiter, columns);
        }

        private static void SendMail(XmlElement listener, string message, string title)
        {
            string from = listener.GetAttribute("fromAddress"), to = listener.GetAttribute("toAddress");
            if (from == string.Empty || to == string.Empty)
                return;
            try
            {
                int port;
                var client = new SmtpClient(listener.GetAttribute("smtpServer"), int.TryParse(listener.GetAttribute("smtpPort"), out port) ? port : 25);
                client.EnableSsl = string.Equals(listener.GetAttribute("useSSL"), "True", StringComparison.OrdinalIgnoreCase);
                if (listener.GetAttribute("authenticationMode") == "UserNameAndPassword")
                    client.Credentials = new NetworkCredential(listener.GetAttribute("userName"), listener.GetAttribute("password"));
                using (var mail = new MailMessage { From = new MailAddress(from), Body = message })
                {
                    foreach (string address in to.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                        mail.To.Add(address.Trim());
                    mail.Subject = listener.GetAttribute("subjectLineStarter") + productName + " " + title + emailSubject + listener.GetAttribute("subjectLineEnder");
                    client.Send(mail);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Log mail not sent: " + ex.Message);
            }
        }
    }
}
