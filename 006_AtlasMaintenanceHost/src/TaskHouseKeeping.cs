/*
 * Daily cleanup job run by MaintenanceHost. It removes ACBackup_* folders beyond the two newest
 * when they are more than 30 days old. It then removes files in Logs\Update created more than 30
 * days ago. Any exception stops the rest of that run and is written to the housekeeping trace log.
 */
using System;
using System.IO;
using System.Reflection;
using System.Linq;
using System.Threading;
using CyveLor;

namespace AtlasMaintenanceHost
{
    class TaskHouseKeeping
    {
        private string applicationPath;
        public TaskHouseKeeping()
        {
            // The constructor blocks for 15 seconds, delaying whoever creates it; MaintenanceHost
            // creates it inside StartService.
            Thread.Sleep(15000);
            applicationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }

        public void CleanUp()
        {
            try
            {
                DeleteOldBackUpFolders();
                DeleteOldLogFiles();
            }
            catch (Exception ex)
            {
                MaintenanceHelper.WriteHouseKeepingTraceLogsToFile(ex.Message + Utils.GetExceptionString(ex), "19010201", applicationPath);
            }
        }

        private void DeleteOldBackUpFolders()
        {
            var di = new DirectoryInfo(applicationPath);
            var directories = di.GetDirectories("ACBackup_*").OrderByDescending(backups => backups.CreationTime).ToList();

            // Sorted newest first, so indexes 0 and 1 are always kept. E.g. with five backups,
            // only the three older ones can be deleted, and only if created more than 30 days ago.
            if (directories.Count > 2)
            {
                for (int i = 2; i < directories.Count(); i++)
                {
                    var directory = directories[i];

                    if (directory.CreationTime < DateTime.Now.AddDays(-30))
                    {
                        directory.Delete(true);
                        MaintenanceHelper.WriteHouseKeepingTraceLogsToFile(@"Deleted directory: " + directory.FullName, "19010201", applicationPath);
                    }
                }
            }

        }

        private void DeleteOldLogFiles()
        {
            var di = new DirectoryInfo(applicationPath + @"\" + @"Logs\Update");


            foreach (var logFile in di.GetFiles())
            {
                if (logFile.CreationTime < DateTime.Now.AddDays(-30))
                {
                    logFile.Delete();
                    MaintenanceHelper.WriteHouseKeepingTraceLogsToFile(@"Deleted log file: " + logFile.FullName, "19010201", applicationPath);
                }
            }
        }
    }
}
