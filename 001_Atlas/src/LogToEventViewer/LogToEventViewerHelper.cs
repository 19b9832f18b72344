/*
 * Base for event-viewer destinations: a subclass sets EventSource, then calls LogToEventViewer,
 * which picks the entry type from the event code and writes the message. Exceptions propagate to
 * the subclass's catch block.
 */
using System;
using System.Diagnostics;
using Atlas.Common;

namespace Atlas.LogToEventViewer
{
    internal abstract class LogToEventViewerHelper : Helper
    {
        public string EventSource { get; set; }

        public bool LogToEventViewer(ALog.EVENT_CODE eventCode, ALog.SEVERITY_LEVEL severity, string component, string message)
        {
            try
            {
                EventLogEntryType eventLogEntryType = EventLogEntryType.Error;

                using EventLog eventLog = new EventLog("");
                eventLog.Source = this.EventSource;

                // Exception maps to Error, Warning maps to Warning, and every other code maps to
                // Information.
                switch (eventCode)
                {
                    case ALog.EVENT_CODE.Exception:
                        eventLogEntryType = EventLogEntryType.Error;
                        break;
                    case ALog.EVENT_CODE.Warning:
                        eventLogEntryType = EventLogEntryType.Warning;
                        break;
                    default:
                        eventLogEntryType = EventLogEntryType.Information;
                        break;
                }

                // The event ID is the code's numeric value; WriteEntry throws ArgumentException
                // for IDs outside 0 to 65535.
                eventLog.WriteEntry(message, eventLogEntryType, Convert.ToInt32(eventCode));

                return true;
            }
            catch
            {
                throw;
            }
        }
    }
}
