/*
 * Event-viewer destination for records whose LogEntity.Message is an ACEntity. It writes the entry
 * under an event source named after the record's process name. The body is the record's message,
 * followed by labelled lines of timing, codes, transfer details and system information. Any
 * failure is reported through Helper.EventLogging and returned as false instead of thrown.
 */
using System;
using Atlas.LogToPort;
using Atlas.LogToEmail;
using Atlas.LogToSqlCe;
using Atlas.Common;

namespace Atlas.LogToEventViewer
{
    internal sealed class AtlasConnect : LogToEventViewerHelper, ILogToEventViewerBehavior
    {
        private ACEntity acEntity = null;
        private string Delimiter = "\r\n";
        public bool Log(LogEntity entity)
        {
            try
            {
                // Cleared first so that, if the cast fails, the catch block reports no message
                // rather than the previous call's.
                this.acEntity = null;
                // A Message of another type throws InvalidCastException; a null Message passes the
                // cast and then fails at ProcessName.
                this.acEntity = (Atlas.Common.ACEntity)entity.Message;
                // The process name becomes the event source, so a blank one is rejected before
                // writing.
                if (this.acEntity.ProcessName.Trim() == string.Empty) throw new Exception("Process name not found");
                this.EventSource = this.acEntity.ProcessName;
                // LogTime is shown as month/day/year with a colon before the milliseconds; the
                // double CRLF leaves a blank line after the message.
                string message = this.acEntity.Message
                                 + "\r\n\r\nLogTime: " + string.Format("{0:MM/dd/yyyy HH:mm:ss:fff}", this.acEntity.LogTime)
                                 + this.Delimiter + "TimeZone: " + this.acEntity.TimeZone
                                 + this.Delimiter + "EventCode: " + this.acEntity.EventCode
                                 + this.Delimiter + "Severity: " + this.acEntity.Severity
                                 + this.Delimiter + "Shuttle: " + this.acEntity.Shuttle
                                 + this.Delimiter + "TransferMode: " + this.acEntity.TransferMode
                                 + this.Delimiter + "ProcessName: " + this.acEntity.ProcessName
                                 + this.Delimiter + "\r\nSystem Info:-"
                                 + this.Delimiter + "Computer Name: " + this.acEntity.ComputerName
                                 + this.Delimiter + "IP Address: " + this.acEntity.IPAddress
                                 + this.Delimiter + "Manufacturer: " + this.acEntity.Manufacturer
                                 + this.Delimiter + "Model: " + this.acEntity.Model
                                 + this.Delimiter + "OS Name: " + this.acEntity.OSName
                                 + this.Delimiter + "OS Version: " + this.acEntity.OSVersion
                                 + this.Delimiter + "System Type: " + this.acEntity.SystemType
                                 + this.Delimiter + "Total Physical Memory: " + this.acEntity.TotalPhysicalMemory
                                 + this.Delimiter + "Windows Directory: " + this.acEntity.WindowsDirectory;

                // The entry type and event ID come from the LogEntity's EventCode, not from the
                // ACEntity's.
                return this.LogToEventViewer(entity.EventCode, entity.Severity, entity.Component, message);
            }
            catch (Exception ex)
            {
                Helper.EventLogging("Atlas.LogToEventViewer notification exception:\r\n" + ex.Message + "\r\n" + ex.StackTrace + "\r\n\r\nLog Message: " + (this.acEntity == null ? null : this.acEntity.Message));
                return false;
            }
        }
    }
}
