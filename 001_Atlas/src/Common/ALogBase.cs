/*
 * Declares the shared shape of a logger with one behavior object per destination: file, server,
 * e-mail, event viewer, port and SQL CE. A subclass builds a LogEntity for a destination with the
 * matching Generate method and passes it to the matching Log method. That method forwards the
 * entity to the destination's behavior and returns its bool result. ACEntity holds one parsed log
 * record; Helper.CreateACCustomData fills it from XML, and the event-viewer AtlasConnect behavior
 * formats it into entry text.
 */
using System;
using Atlas.LogToFile;
using Atlas.LogToEmail;
using Atlas.LogToEventViewer;
using Atlas.LogToPort;
using Atlas.LogToSqlCe;
using Atlas.LogToServer;

namespace Atlas.Common
{
    internal abstract class ALogBase
    {
        /// <summary>
        /// None of these fields is assigned here; a subclass must set each one it uses, or the
        /// matching Log method throws NullReferenceException.
        /// </summary>
        protected ILogToFileBehavior fileBehavior;
        protected ILogToServerBehavior serverBehavior;
        protected ILogToEmailBehavior emailBehavior;
        protected ILogToEventViewerBehavior eventViewerBehavior;
        protected ILogToPortBehavior portBehavior;
        protected ILogToSqlCeBehavior sqlceBehavior;

        public abstract LogEntity GenerateLogToFileEntity(ALog.EVENT_CODE eventCode, ALog.SEVERITY_LEVEL severityCode, string component);
        public abstract LogEntity GenerateLogToServerEntity(ALog.EVENT_CODE eventCode, ALog.SEVERITY_LEVEL severityCode, string component);
        public abstract LogEntity GenerateLogToEmailEntity(ALog.EVENT_CODE eventCode, ALog.SEVERITY_LEVEL severityCode, string component);
        public abstract LogEntity GenerateLogToEventViewerEntity(ALog.EVENT_CODE eventCode, ALog.SEVERITY_LEVEL severityCode, string component);
        public abstract LogEntity GenerateLogToPortEntity(ALog.EVENT_CODE eventCode, ALog.SEVERITY_LEVEL severityCode, string component);
        public abstract LogEntity GenerateLogToSqlCeEntity(ALog.EVENT_CODE eventCode, ALog.SEVERITY_LEVEL severityCode, string component);

        public bool LogFile(LogEntity entity)
        {
            return fileBehavior.Log(entity);
        }

        public bool LogServer(LogEntity entity)
        {
            return serverBehavior.Log(entity);
        }

        public bool LogEmail(LogEntity entity)
        {
            return emailBehavior.Log(entity);
        }

        public bool LogEventViewer(LogEntity entity)
        {
            return eventViewerBehavior.Log(entity);
        }

        public bool LogPort(LogEntity entity)
        {
            return portBehavior.Log(entity);
        }

        public bool LogSqlCe(LogEntity entity)
        {
            return sqlceBehavior.Log(entity);
        }

    }

    /// <summary>
    /// When built by Helper.CreateACCustomData, each string property holds the decoded text of the
    /// Log child element of the same name (SiteID reads SiteId), or an empty string when that
    /// element is missing.
    /// </summary>
    public class ACEntity
    {
        //extract from message is here
        public DateTime LogTime { get; set; }
        public string LogType { get; set; }
        public string Shuttle { get; set; }
        public string SiteID { get; set; }
        public string ProcessName { get; set; }
        public string TransferMode { get; set; }
        /// <summary>
        /// Filled by case-insensitive Enum.Parse of the element text, so names in any case, or
        /// numeric values, are accepted.
        /// </summary>
        public ALog.EVENT_CODE EventCode { get; set; }
        public ALog.SEVERITY_LEVEL Severity { get; set; }
        public string TimeZone { get; set; }
        public string FileName { get; set; }
        public string FileLocation { get; set; }
        public string FileStatus { get; set; }
        public double FileSize { get; set; }
        public string Message { get; set; }
        public string IPAddress { get; set; }
        public string ComputerName { get; set; }
        public string Manufacturer { get; set; }
        public string Model { get; set; }
        public string OSName { get; set; }
        public string OSVersion { get; set; }
        public string SystemType { get; set; }
        public string TotalPhysicalMemory { get; set; }
        public string WindowsDirectory { get; set; }
        public string FromEmail { get; set; }
        public string ToEmail { get; set; }
        public string SmtpServer { get; set; }
        public string EmailSubject { get; set; }
    }

}
