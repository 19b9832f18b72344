/*
 * Reads logging settings from the appSettings section of ALog.config in the application's base
 * directory and exposes each one as a static property. Every getter calls GetValueForKey, which
 * loads and parses the whole file again on each access. Edits to the file therefore show up on the
 * next read, and no state is kept between calls. Numeric settings fall back to a fixed default
 * when the key is absent or its value is empty, then go through Convert, so a non-numeric value
 * throws instead of falling back.
 */
using System;
using System.Web;
using System.Xml.Linq;
using System.Linq;


namespace Atlas.Common
{
    internal class ConfigValues
    {
        /// <summary>
        /// Shared fallback for every level property, kept as a string so it goes through the same
        /// Convert.ToInt32 call as a configured value.
        /// </summary>
        private static string DefaultSeverityLevel = "60";

        /// <summary>
        /// Matches configuration/appSettings/add elements by exact, case-sensitive key and returns
        /// the first match's value attribute, or an empty string when none match. A present key
        /// with an empty value is therefore treated the same as a missing one. A missing or
        /// malformed file makes XDocument.Load throw, and that exception reaches the property's
        /// caller unchanged.
        /// </summary>
        private static string GetValueForKey(string key)
        {
            try
            {
                System.Xml.Linq.XDocument XmlFile = XDocument.Load(AppDomain.CurrentDomain.BaseDirectory + "ALog.config");

                // The query is deferred, so Count() and First() below each enumerate it, and the
                // elements are walked twice.
                var results = (from p in XmlFile.Elements("configuration").Elements("appSettings").Elements("add") where p.Attribute("key").Value == key select p.Attribute("value").Value);
                if (results.Count() == 0)
                    return string.Empty;
                else
                    return results.First();
            }
            catch
            {
                throw;
            }

        }
        public static int ServerLogLevel
        {
            get
            {
                string s = GetValueForKey("ServerLogLevel");
                // Example: a value of "40" yields 40, no entry yields 60 from
                // DefaultSeverityLevel, and "abc" throws FormatException.
                return Convert.ToInt32(s != string.Empty ? s : DefaultSeverityLevel);
            }
        }
        public static string ServerUrl
        {
            get { return GetValueForKey("ServerURL"); }
        }
        public static string ServerNameSpace
        {
            get { return GetValueForKey("ServerNameSpace"); }
        }

        public static int LogLevel
        {
            get
            {
                string s = GetValueForKey("LogLevel");
                return Convert.ToInt32(s != string.Empty ? s : DefaultSeverityLevel);
            }
        }
        public static string LogFileName
        {
            get { return GetValueForKey("LogFile"); }
        }
        public static string LogDirectory
        {
            get { return GetValueForKey("LogDirectory"); }
        }
        public static string BkUpLogFileWhen
        {
            get
            {
                string s = GetValueForKey("BkUpLogFileWhen");
                // Returned as raw text without validation, so whatever string the file holds is
                // passed through as is.
                return s != string.Empty ? s : "hour";
            }
        }
        public static int BkUpLogFileCriteria
        {
            get
            {
                string s = GetValueForKey("BkUpLogFileCriteria");
                return Convert.ToInt32(s != string.Empty ? s : "1");
            }
        }

        public static int BkUpLogFileSizeInKB
        {
            get
            {
                string s = GetValueForKey("BkUpLogFileSizeInKB");
                return Convert.ToInt32(s != string.Empty ? s : "0");
            }
        }
        public static int MaxBkUpLogFileToKeep
        {
            get
            {
                string s = GetValueForKey("MaxBkUpLogFileToKeep");
                return Convert.ToInt32(s != string.Empty ? s : "-1");
            }
        }

        public static int AutoDeleteFilesOlderThan
        {
            get
            {
                string s = GetValueForKey("AutoDeleteFilesOlderThan");
                return Convert.ToInt32(s != string.Empty ? s : "0");
            }
        }

        public static int EmailLogLevel
        {
            get
            {
                string s = GetValueForKey("EmailLogLevel");
                return Convert.ToInt32(s != string.Empty ? s : DefaultSeverityLevel);
            }
        }
        public static string SMTPServer
        {
            get { return GetValueForKey("SMTPServer"); }
        }
        public static string[] EMail
        {
            // Splits on semicolons without trimming or dropping blanks. "a@x;b@y" gives two
            // addresses, while "a@x; b@y;" gives "a@x", " b@y" and an empty entry. A missing key
            // gives a one-element array holding an empty string.
            get { return GetValueForKey("EMail").Split(Convert.ToChar(";")); }
        }
        public static string FromEmail
        {
            get { return GetValueForKey("SenderEMail"); }
        }
        public static int EventViewerLogLevel
        {
            get
            {
                string s = GetValueForKey("EventViewerLogLevel");
                return Convert.ToInt32(s != string.Empty ? s : DefaultSeverityLevel);
            }
        }

        //Logger.LogToPort
        public static int PortLogLevel
        {
            get
            {
                string s = GetValueForKey("PortLogLevel");
                return Convert.ToInt32(s != string.Empty ? s : DefaultSeverityLevel);
            }
        }
        public static string LogToPortServerIP
        {
            get { return GetValueForKey("LogToPortServerIP"); }
        }
        public static int LogToPortServerPort
        {
            get
            {
                string s = GetValueForKey("LogToPortServerPort");
                // Falls back to -1 when the key is absent or empty, the same fallback
                // MaxBkUpLogFileToKeep uses.
                return Convert.ToInt32(s != string.Empty ? s : "-1");
            }
        }

        //Logger.SqlCeLog
        public static int SqlCeLogLevel
        {
            get
            {
                string s = GetValueForKey("SqlCeLogLevel");
                return Convert.ToInt32(s != string.Empty ? s : DefaultSeverityLevel);
            }
        }
        public static string SqlCeDbName
        {
            get { return GetValueForKey("SqlCeDbName"); }
        }
        public static string SqlCeDbPwd
        {
            get { return GetValueForKey("SqlCeDbPwd"); }
        }

        public static int AutoDeleteSqlRecordsOlderThan
        {
            get
            {
                string s = GetValueForKey("AutoDeleteSqlRecordsOlderThan");
                // Unlike the other auto-delete setting, which defaults to 0, this one falls back
                // to 7 when unset.
                return Convert.ToInt32(s != string.Empty ? s : "7");
            }
        }

        /// <summary>
        /// Uses long and Convert.ToInt64, unlike the other numeric settings, so values beyond the
        /// int range still parse. The fallback is 4000.
        /// </summary>
        public static long MaxSqlSizeInMB
        {
            get
            {
                string s = GetValueForKey("MaxSqlSizeInMB");
                return Convert.ToInt64(s != string.Empty ? s : "4000");
            }
        }
    }
}
