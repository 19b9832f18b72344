/*
 * These methods append one timestamped line to a log file under applicationPath\Logs\Update: a
 * daily maintenance log, a daily housekeeping log, or a single undated auto-update log. Each call
 * opens the file, writes the line and closes it, so no state is kept between calls.
 */
using System;
using System.IO;
namespace AtlasMaintenanceHost
{
    class MaintenanceHelper
    {
        public static void WriteMaintenanceTraceLogsToFile(string message, string traceNumber, string applicationPath)
        {
            bool traceFileExist = false;

            // The yyyyMMdd part of the name starts a new file each day, and the path is built by
            // plain concatenation, so applicationPath should not end in a backslash.
            string path = applicationPath + @"\Logs\Update\MaintenanceLog_" + System.DateTime.Now.ToString("yyyyMMdd") + ".log";
            if (File.Exists(path))
            {
                traceFileExist = true;
            }
            // The Logs\Update folder must already exist; the StreamWriter constructor throws
            // DirectoryNotFoundException if it is missing.
            using (StreamWriter traceWriteActivity = new StreamWriter(path, traceFileExist))
            {
                // Each line reads as the time with milliseconds after a colon, then the trace
                // number, then the message, separated by " | ".
                traceWriteActivity.WriteLine(System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fff") + " | " + traceNumber + " | " + message);
            }
        }

        public static void WriteHouseKeepingTraceLogsToFile(string message, string traceNumber, string applicationPath)
        {
            bool traceFileExist = false;

            string path = applicationPath + @"\Logs\Update\HouseKeepingLog_" + System.DateTime.Now.ToString("yyyyMMdd") + ".log";
            if (File.Exists(path))
            {
                traceFileExist = true;
            }

            using (StreamWriter traceWriteActivity = new StreamWriter(path, traceFileExist))
            {
                traceWriteActivity.WriteLine(System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fff") + " | " + traceNumber + " | " + message);
            }
        }

        public static void WriteMaintenanceUpdateLogsToFile(string message, string applicationPath)
        {
            bool tFileExists = false;

            string tFileName = applicationPath + @"\Logs\Update\AutoUpdateLogs.log";
            if (File.Exists(tFileName))
            {
                tFileExists = true;
            }

            using (StreamWriter w = new StreamWriter(tFileName, tFileExists))
            {
                // Unlike the two daily logs, this line has no trace number column, only the time
                // and the message.
                w.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fff") + " | " + message);
            }
        }
    }
}
