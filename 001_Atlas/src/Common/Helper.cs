/*
 * Provides static helpers that the log destinations inherit. One is a last-resort writer that puts
 * an Error entry in the Windows event log under the source ALog. The others turn a message holding
 * XML Log records separated by <LogBreak/> into ACEntity objects: GetACCustomDataList splits the
 * text, CreateACCustomData parses each record, and GetValueFromACMessage reads one child element
 * of the Log root. Parsing errors propagate to the caller; event-log errors do not.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Xml.Linq;

namespace Atlas.Common
{
    internal abstract class Helper
    {
        /// <summary>
        /// This method is to log a message in the Event Viewer
        /// </summary>
        /// <param name="message"></param>
        public static void EventLogging(string message)
        {
            // Every exception is swallowed, so reporting a failure from a destination's catch
            // block does not itself throw.
            try
            {
                using EventLog eventLog = new EventLog("");
                eventLog.Source = "ALog";
                eventLog.WriteEntry(message, EventLogEntryType.Error);
            }
            catch
            {

            }
        }

        public static List<ACEntity> GetACCustomDataList(string message)
        {
            try
            {
                List<ACEntity> acList = new List<ACEntity>();
                string[] messageTokenizer = { "<LogBreak/>" };
                // StringSplitOptions.None keeps empty pieces, such as the one after a trailing
                // <LogBreak/>; the Trim check below drops them, so A<LogBreak/>B<LogBreak/> yields
                // two entities.
                string[] splitMessages = message.Split(messageTokenizer, StringSplitOptions.None);
                foreach (string messageText in splitMessages)
                {
                    if (messageText.Trim() != string.Empty)
                    {
                        // One malformed record throws, and the whole list is lost, not just that
                        // record.
                        ACEntity oACEntity = CreateACCustomData(messageText.Trim());
                        acList.Add(oACEntity);
                    }
                }

                return acList;
            }
            catch (Exception)
            {

                throw;
            }
        }

        public static ACEntity CreateACCustomData(string message)
        {
            try
            {
                XDocument xMessage = XDocument.Parse(message);
                ACEntity oACEntity = new ACEntity();
                oACEntity.LogType = GetValueFromACMessage(xMessage, "LogType");
                // LogTime must be exactly 17 digits, year through milliseconds with no separators;
                // a missing element yields an empty string, and ParseExact throws FormatException.
                oACEntity.LogTime = DateTime.ParseExact(GetValueFromACMessage(xMessage, "LogTime"), "yyyyMMddHHmmssfff", null);
                oACEntity.Shuttle = GetValueFromACMessage(xMessage, "Shuttle");
                oACEntity.SiteID = GetValueFromACMessage(xMessage, "SiteId");
                oACEntity.TransferMode = GetValueFromACMessage(xMessage, "TransferMode");

                // Enum.Parse ignores case and also accepts a numeric string; an empty or unknown
                // value throws ArgumentException.
                oACEntity.EventCode = (ALog.EVENT_CODE)Enum.Parse(typeof(ALog.EVENT_CODE), GetValueFromACMessage(xMessage, "EventCode"), true);

                oACEntity.Severity = (ALog.SEVERITY_LEVEL)Enum.Parse(typeof(ALog.SEVERITY_LEVEL), GetValueFromACMessage(xMessage, "Severity"), true);

                oACEntity.ProcessName = GetValueFromACMessage(xMessage, "ProcessName");
                oACEntity.TimeZone = GetValueFromACMessage(xMessage, "TimeZone");
                oACEntity.FileName = GetValueFromACMessage(xMessage, "FileName");
                oACEntity.FileLocation = GetValueFromACMessage(xMessage, "FileLocation");
                oACEntity.FileStatus = GetValueFromACMessage(xMessage, "FileStatus");
                oACEntity.FileSize = Convert.ToDouble(GetValueFromACMessage(xMessage, "FileSize"));
                oACEntity.Message = GetValueFromACMessage(xMessage, "Message");
                oACEntity.IPAddress = GetValueFromACMessage(xMessage, "IPAddress");
                oACEntity.ComputerName = GetValueFromACMessage(xMessage, "ComputerName");
                oACEntity.Manufacturer = GetValueFromACMessage(xMessage, "Manufacturer");
                oACEntity.Model = GetValueFromACMessage(xMessage, "Model");
                oACEntity.OSName = GetValueFromACMessage(xMessage, "OSName");
                oACEntity.OSVersion = GetValueFromACMessage(xMessage, "OSVersion");
                oACEntity.SystemType = GetValueFromACMessage(xMessage, "SystemType");
                oACEntity.TotalPhysicalMemory = GetValueFromACMessage(xMessage, "TotalPhysicalMemory");
                oACEntity.WindowsDirectory = GetValueFromACMessage(xMessage, "WindowsDirectory");
                oACEntity.FromEmail = GetValueFromACMessage(xMessage, "FromEmail");
                oACEntity.ToEmail = GetValueFromACMessage(xMessage, "ToEmail");
                oACEntity.SmtpServer = GetValueFromACMessage(xMessage, "SmtpServer");
                oACEntity.EmailSubject = GetValueFromACMessage(xMessage, "EmailSubject");

                return oACEntity;
            }
            catch (Exception)
            {

                throw;
            }
        }

        private static string GetValueFromACMessage(XDocument xMessage, string key)
        {
            try
            {
                // Matches only a root element named exactly Log; with any other root, every value
                // read comes back empty.
                var xValue = from p in xMessage.Elements("Log").Elements(key)
                             select p.Value;

                if (xValue.Count() == 0)
                {
                    return string.Empty;
                }
                else
                {
                    // The first matching element wins. XML parsing already decodes one level of
                    // entities and HtmlDecode decodes a second: element text &amp;lt;b&amp;gt;
                    // reaches here as &lt;b&gt; and is returned as <b>.
                    return WebUtility.HtmlDecode(xValue.First());
                }
            }
            catch
            {
                throw;
            }
        }



    }
}
