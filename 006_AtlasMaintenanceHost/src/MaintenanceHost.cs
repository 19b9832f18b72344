/*
 * Service entry point. After a start delay it makes sure the Logs\Update folder exists, then
 * enlists two periodic jobs with AtlasPeriodicTaskFactory: the update check every 30 minutes and
 * housekeeping every 24 hours. StartService enlists both before it calls Execute. StopService
 * cancels the single token that both jobs were enlisted with.
 */
using System;
using System.IO;
using System.Reflection;
using System.Diagnostics;
using System.Threading;
using CyveLor;
using NorteTor;
using NorteTor.Config;

namespace AtlasMaintenanceHost
{
    public class MaintenanceHost : IServiceBus
    {
        private CancellationTokenSource cancellationTokenSource = new CancellationTokenSource();
        private IServiceConfig serviceConfiguration;
        private AtlasPeriodicTaskFactory taskFactory = new AtlasPeriodicTaskFactory();
        // Time in milliseconds
        private readonly int updateScheduleCheckInterval = (1000 * 60) * 30; // 30 Min
        private readonly int cleanUpCheckInterval = (1000 * 60) * 60 * 24;// 24 hour

        private string applicationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

        public void StartService()
        {
            try
            {
                // Blocks the calling thread for 15 seconds. TaskHouseKeeping's constructor adds
                // another 15 seconds inside CreateTasks, so Execute starts about 30 seconds after
                // the call.
                Thread.Sleep(15000);

                string tLogsUpdateFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\Logs\Update";

                if (!Directory.Exists(tLogsUpdateFolder))
                {
                    Directory.CreateDirectory(tLogsUpdateFolder);
                }

                // ServiceConfig is built here rather than at field initialisation, so a failure
                // while reading it lands in the catch below.
                serviceConfiguration = new ServiceConfig();
                CreateTasks();
                taskFactory.Execute(); // Start executing tasks
            }
            catch (Exception ex)
            {
                // If writing the trace log fails too, an entry goes to the Windows event log under
                // source ACAutoUpdate. It holds the logging error's message followed by the
                // original exception's details.
                try
                {
                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile(ex.Message + Utils.GetExceptionString(ex), "19010101", applicationPath);
                }
                catch (Exception exep)
                {
                    using (EventLog eventLog = new EventLog())
                    {
                        eventLog.Source = "ACAutoUpdate";
                        eventLog.WriteEntry(exep.Message + "\n\n" + Utils.GetExceptionString(ex), EventLogEntryType.Error, 1800);
                    }
                }
            }

        }

        public void StopService()
        {
            cancellationTokenSource.Cancel();
        }

        private void CreateTasks()
        {
            TaskClientUpdate updateTask = new TaskClientUpdate(serviceConfiguration);
            Action doUpdateTask = () => { updateTask.MaintenanceCheck(); };
            taskFactory.EnlistTask(doUpdateTask, updateScheduleCheckInterval, cancellationTokenSource.Token);
            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Started task MaintenanceCheck; Scheduled interval is :" + updateScheduleCheckInterval, "19010302", applicationPath);

            TaskHouseKeeping houseKeeping = new TaskHouseKeeping();
            Action doCleanUpTask = () => { houseKeeping.CleanUp(); };
            taskFactory.EnlistTask(doCleanUpTask, cleanUpCheckInterval, cancellationTokenSource.Token);
            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Started task CleanUp; Scheduled interval is :" + cleanUpCheckInterval, "19010303", applicationPath);
        }
    }
}
