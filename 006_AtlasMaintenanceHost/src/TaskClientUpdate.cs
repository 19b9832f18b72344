/*
 * Runs the client's scheduled self-update, one MaintenanceCheck per periodic interval. Each check
 * sends system info until the server accepts it once, forwards a pending AutoUpdateLogs.log, then
 * fetches the schedule. A schedule dated today arms a one-shot delay that calls ExecuteUpdate at
 * that time of day. ExecuteUpdate confirms the schedule, downloads the package, writes and
 * hash-checks it beside this assembly, and runs SelfUpdate.exe. The flags, scheduledUpdateTime and
 * scheduleCancellationToken are shared by the periodic check and the delayed callback, which run
 * apart from each other.
 */
using NorteTor.Config;
using System;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Runtime.Versioning;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using CyveLor;

namespace AtlasMaintenanceHost
{
    public class TaskClientUpdate
    {
        /// <summary>
        /// Replaced each time a delay is armed. Cancelling it skips the pending ExecuteUpdate
        /// continuation, though the delay itself still runs out.
        /// </summary>
        private CancellationTokenSource scheduleCancellationToken;
        private IServiceConfig serviceConfig;
        private UpdateApi apiProxy;
        private ClientAuthData clientAuthData;
        /// <summary>
        /// The time the armed delay belongs to. ExecuteUpdate goes ahead only while the server
        /// still returns exactly this time.
        /// </summary>
        private DateTime scheduledUpdateTime;
        private bool isClientInfoUpdated;
        private bool isAutoUpdateExecutionInProgress;
        /// <summary>
        /// Starts true so that the first check forwards a log left from an earlier run. After that
        /// it is set again only by a failed ExecuteUpdate or by a return from SelfUpdate.exe.
        /// </summary>
        private bool isAutoUpdateStatusSendToServer = true;

        private string applicationPath;
        public TaskClientUpdate(IServiceConfig serviceConfiguration)
        {
            scheduleCancellationToken = new CancellationTokenSource();
            applicationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            serviceConfig = serviceConfiguration;
            apiProxy = new UpdateApi(serviceConfiguration);
            clientAuthData = new ClientAuthData();
            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Client service name : " + serviceConfig.ACClientServiceName + ";" +
                "Client version : "+ serviceConfig.ACClientVersion + ";" +
                "AutoUpdate url : " + serviceConfig.AutoUpdateURL, "19020101", applicationPath);
        }

        /// <summary>
        /// The three steps run in this order inside one try. An exception from any of them skips
        /// the rest for this interval, and the next periodic call starts again from the top.
        /// </summary>
        public void MaintenanceCheck()
        {
            try
            {
                SendClientInfo();
                SendAutoUpdateLog();
                CheckForUpdateSchedule();
            }
            catch (Exception ex)
            {
                try
                {
                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile(Utils.GetExceptionString(ex), "19010101", applicationPath);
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

        private void SendClientInfo()
        {
            // Once the send succeeds it is never repeated. A failed send leaves the flag false, so
            // a new snapshot is built and sent on the next interval.
            if (!isClientInfoUpdated)
            {
                ClientSystemInfoData clientInfo = new ClientSystemInfoData();
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile("isClientInfoUpdated is : " + isClientInfoUpdated.ToString(), "19020302", applicationPath);
                if (apiProxy.SendClientSystemInfoToServer(clientInfo))
                {
                    isClientInfoUpdated = true;
                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile("isClientInfoUpdated : " + isClientInfoUpdated.ToString(), "19020303", applicationPath);
                }
                clientInfo = null;
            }
        }

        private void SendAutoUpdateLog()
        {
            // The flag is cleared even when no log file exists. The file is therefore looked for
            // only on the first check and after update attempts that set the flag again.
            if (isAutoUpdateStatusSendToServer)
            {
                AutoUpdateStatusData autoUpdateStatus = new AutoUpdateStatusData();
                if (File.Exists(applicationPath + @"\Logs\Update\AutoUpdateLogs.log"))
                {
                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Sending log file: " + applicationPath + @"\Logs\Update\AutoUpdateLogs.log" + " to server", "19020402", applicationPath);
                    autoUpdateStatus.CancelledBy = string.Empty;
                    string updateLog = File.ReadAllText(applicationPath + @"\Logs\Update\AutoUpdateLogs.log");
                    autoUpdateStatus.UpdateLog = updateLog;

                    // Success is read only from this exact sentence anywhere in the log. Any other
                    // log text is reported as a failed update.
                    if (updateLog.Contains("Auto update completed successfully."))
                    {
                        autoUpdateStatus.ClientUpdateStatus = true;
                    }
                    else
                    {
                        autoUpdateStatus.ClientUpdateStatus = false;
                    }

                    // If this send throws, the file is not moved and the flag stays true, so the
                    // next check tries again.
                    apiProxy.SendAutoUpdateStatusToServer(autoUpdateStatus);

                    // The sent log is archived under a yyyyMMdd_HHmm stamp of local time. A file
                    // that already has this minute's name is deleted first, because File.Move
                    // throws when the target exists.
                    if (File.Exists(applicationPath + @"\Logs\Update\AutoUpdateLogs_" + System.DateTime.Now.ToString("yyyyMMdd_HHmm") + ".log"))
                    {
                        File.Delete(applicationPath + @"\Logs\Update\AutoUpdateLogs_" + System.DateTime.Now.ToString("yyyyMMdd_HHmm") + ".log");
                    }

                    File.Move(applicationPath + @"\Logs\Update\AutoUpdateLogs.log", applicationPath + @"\Logs\Update\AutoUpdateLogs_" + System.DateTime.Now.ToString("yyyyMMdd_HHmm") + ".log");
                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile("AutoUpdateLogs.log has been renamed from " + applicationPath + @"\Logs\Update\AutoUpdateLogs.log to " + applicationPath + @"\Logs\Update\AutoUpdateLogs_" + System.DateTime.Now.ToString("yyyyMMdd_HHmm") + ".log", "19020403", applicationPath);
                }
                autoUpdateStatus = null;
                isAutoUpdateStatusSendToServer = false;
            }

        }

        private void CheckForUpdateSchedule()
        {
            // No schedule is requested until the server has accepted system info.
            if (isClientInfoUpdated)
            {
                AutoUpdateScheduleData updateSchedule = GetAndValidateSchedule(false);
                if (updateSchedule != null)
                {
                    // The expected format is a four-digit year, month, day, a literal T, then
                    // 24-hour hour and minute. Any other shape throws FormatException into
                    // MaintenanceCheck's catch.
                    scheduledUpdateTime = DateTime.ParseExact(updateSchedule.ScheduledUpdateTime, @"yyyyMMddTHHmm", CultureInfo.InvariantCulture);

                    // Only a schedule dated today arms a delay. Because this runs every interval,
                    // the same schedule rearms it each time with a freshly computed wait. A later
                    // date waits until a check runs on that day.
                    if (scheduledUpdateTime.Date == DateTime.Today && (!isAutoUpdateExecutionInProgress))
                    {
                        SetUpTimer(ExecuteUpdate, new TimeSpan(scheduledUpdateTime.Hour, scheduledUpdateTime.Minute, scheduledUpdateTime.Second));
                    }
                }
            }
        }

        /// <summary>
        /// Returns the schedule only if the framework version and free disk space checks pass,
        /// otherwise null. On a periodic check (false) a failure is reported to the server as
        /// cancelled by System; just before updating (true) the reasons go to the update log
        /// instead. An empty ScheduledUpdateTime means there is no schedule and cancels any armed
        /// delay.
        /// </summary>
        private AutoUpdateScheduleData GetAndValidateSchedule(bool isPreUpdateCheck)
        {
            AutoUpdateScheduleData updateSchedule;
            StringBuilder prerequisiteLog = new StringBuilder();
            Version currentFrameWorkVersion;

            updateSchedule = apiProxy.GetUpdateScheduleAndPrerequisite(clientAuthData);

            if (updateSchedule.ScheduledUpdateTime != string.Empty)
            {
                string installedDotNetVersion = Utils.GetInstalledDotNetVersion();
                // Without the .NET Framework setup key (as under Mono) the runtime is at least the framework this program targets.
                currentFrameWorkVersion = new Version(installedDotNetVersion != string.Empty ? installedDotNetVersion : new FrameworkName(typeof(TaskClientUpdate).Assembly.GetCustomAttribute<TargetFrameworkAttribute>().FrameworkName).Version.ToString());
                // Versions compare component by component: prerequisite 4.6.1 against installed
                // 4.7.2 passes, while 4.8 against 4.7.2 fails. An unparsable prerequisite throws.
                bool isPreRequisiteMet = new Version(updateSchedule.FrameworkPrerequisite) <= currentFrameWorkVersion;

                if (!isPreRequisiteMet)
                {
                    prerequisiteLog.AppendLine("Prerequisite check failed;Prerequisite : " + updateSchedule.FrameworkPrerequisite + ";Installed .NET version : " + currentFrameWorkVersion);
                }

                // Disk space is checked only after the framework check passes, and its result
                // becomes the overall verdict.
                if (isPreRequisiteMet)
                {
                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile("ScheduledUpdateTime : " + updateSchedule.ScheduledUpdateTime + " Framework prerequisite: " + updateSchedule.FrameworkPrerequisite, "19020602", applicationPath);
                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Framework prerequisite check success.", "19020603", applicationPath);
                    prerequisiteLog.AppendLine("Framework prerequisite check successful.");
                    isPreRequisiteMet = CheckFreeDiskSpace(ref prerequisiteLog);
                }

                if (!isPreRequisiteMet)
                {
                    if (isPreUpdateCheck)
                    {
                        MaintenanceHelper.WriteMaintenanceUpdateLogsToFile(prerequisiteLog.ToString() ,applicationPath);
                    }
                    else
                    {
                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Prerequisite check failed. Cancelling the autoupdate schedule in server.", "19020604", applicationPath);
                        AutoUpdateStatusData autoUpdateStatus = new AutoUpdateStatusData();
                        autoUpdateStatus.CancelledBy = "System";
                        autoUpdateStatus.ClientUpdateStatus = false;
                        autoUpdateStatus.UpdateLog = prerequisiteLog.ToString();
                        apiProxy.SendAutoUpdateStatusToServer(autoUpdateStatus);
                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Cancelled the autoupdate schedule in server.", "19020605", applicationPath);
                    }
                    updateSchedule = null;
                }
            }
            else
            {
                // A schedule withdrawn on the server therefore stops a pending ExecuteUpdate at
                // the next periodic check.
                scheduleCancellationToken.Cancel();
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Cancelled internal update schedule.", "19020606", applicationPath);
                updateSchedule = null;
            }
            return updateSchedule;
        }

        private bool CheckFreeDiskSpace(ref StringBuilder prerequisiteLog)
        {
            // The drive name is the text before the first colon of applicationPath, e.g. "C" for
            // C:\Program Files\App.
            DriveInfo drive = new DriveInfo(applicationPath.Split(Convert.ToChar(":"))[0].Trim());
            // Two divisions by 1024 turn bytes into MB: 157,286,400 bytes gives 150 and passes.
            // Exactly 100 MB fails, because the test is strictly greater than 100.
            double freeDiskSpaceInMB = (drive.AvailableFreeSpace / 1024f) / 1024f;

            if (freeDiskSpaceInMB > 100)
            {
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Disk free space check successful; Free space: " + freeDiskSpaceInMB + " MB", "19020605", applicationPath);
                prerequisiteLog.AppendLine("Disk free space check successful; Free space: " + freeDiskSpaceInMB + " MB");
                return true;
            }
            else
            {
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Disk free space check Failed.Minimum free space required is 100 MB; Free space: " + freeDiskSpaceInMB + " MB", "19020605", applicationPath);
                prerequisiteLog.AppendLine("Disk free space check Failed. Minimum free space required is 100 MB; Free space: " + freeDiskSpaceInMB + " MB");
                return false;
            }
        }

        /// <summary>
        /// alertTime is a time of day, and the wait is that time minus the current time of day;
        /// e.g. 14:30 scheduled at 14:00 waits 30 minutes. A negative wait means the time has
        /// already passed today: the server is told the update was cancelled by System, and nothing
        /// is armed.
        /// </summary>
        private void SetUpTimer(Action action, TimeSpan alertTime)
        {
            DateTime current = DateTime.Now;
            TimeSpan timeToGo = alertTime - current.TimeOfDay;
            DateTime updateScheduleWithDate = DateTime.Today.Add(alertTime);

            string updateScheduleToDisplay = updateScheduleWithDate.ToString("hh:mm tt");

            if (timeToGo < TimeSpan.Zero)
            {
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Time already passed.", "19020702", applicationPath);
                AutoUpdateStatusData autoUpdateStatus = new AutoUpdateStatusData();
                autoUpdateStatus.CancelledBy = "System";
                autoUpdateStatus.ClientUpdateStatus = false;
                autoUpdateStatus.UpdateLog = "Time already passed;Scheduled time : " + updateScheduleToDisplay + ";Current time :" + current;
                apiProxy.SendAutoUpdateStatusToServer(autoUpdateStatus);
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Cancelled the autoupdate schedule in server.", "19020703", applicationPath);
                return;
            }
            // The previous source is cancelled before the new one is made, so at most one
            // ExecuteUpdate stays pending however often the periodic check rearms.
            scheduleCancellationToken.Cancel();
            scheduleCancellationToken = new CancellationTokenSource();
            // The returned task is neither kept nor awaited, so an exception thrown by
            // ExecuteUpdate stays in that task and reaches no caller here.
            Task.Delay(timeToGo).ContinueWith(x => { action(); }, scheduleCancellationToken.Token);
            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Update will trigger in " + timeToGo.ToString(), "19020704", applicationPath);
        }

        public void ExecuteUpdate()
        {
            isAutoUpdateExecutionInProgress = true;

            try
            {
                // Asks again with isPreUpdateCheck true, so a failed prerequisite now goes to the
                // update log and this run ends without updating.
                AutoUpdateScheduleData updateSchedule = GetAndValidateSchedule(true);

                // A schedule that was moved or withdrawn since the delay was armed ends this run
                // quietly. A moved time dated today is armed by the next periodic check.
                if (updateSchedule != null && DateTime.ParseExact(updateSchedule.ScheduledUpdateTime, @"yyyyMMddTHHmm", CultureInfo.InvariantCulture) == scheduledUpdateTime)
                {
                    int retryCount = 0;

                    // retryCount runs from 0 through 3, so there are at most four attempts. Only
                    // InvalidDataException (a file name outside the folder, an empty file, a hash
                    // mismatch) is retried, after sleeping LoopWaitTime. The fourth such failure
                    // leaves the loop, and so does any other exception.
                    while (retryCount <= 3)
                    {
                        try
                        {
                            UpdatedFileData updateFileData = apiProxy.GetUpdateFileFromServer(clientAuthData);
                            CreateZipFromByteArray(updateFileData.UpdateContentAsBase64, updateFileData.updateFileName);
                            HashVerifyZipFile(updateFileData);
                            StartSelfUpdate(updateFileData.updateFileName, updateFileData.updateType);
                            // Reached only after SelfUpdate.exe has exited, because
                            // StartSelfUpdate waits for it.
                            break;
                        }
                        catch (InvalidDataException ex)
                        {
                            if (retryCount == 3)
                            {
                                throw;
                            }
                            else
                            {
                                MaintenanceHelper.WriteMaintenanceUpdateLogsToFile(Utils.GetExceptionString(ex), applicationPath);
                                retryCount++;
                                Thread.Sleep(serviceConfig.LoopWaitTime);
                            }
                        }
                    }
                }
            }
            // The abort of a stop (the service's domain unloading) is not an update failure to report.
            catch (Exception ex) when (!(ex is ThreadAbortException))
            {
                // Forcing the flag makes SendAutoUpdateLog send the update log at once, including
                // the error just written. The exception is then rethrown into the delayed task.
                isAutoUpdateStatusSendToServer = true;
                MaintenanceHelper.WriteMaintenanceUpdateLogsToFile(Utils.GetExceptionString(ex), applicationPath);
                SendAutoUpdateLog();
                throw;
            }
            finally
            {
                // Cleared on every exit so that later periodic checks can arm delays again.
                isAutoUpdateExecutionInProgress = false;
            }
        }

        /// <summary>
        /// Resolves the server-supplied name under applicationPath and throws InvalidDataException,
        /// which ExecuteUpdate retries, when the result leaves that folder, e.g. "..\x.zip". The
        /// separator appended to basePath stops a sibling folder such as App2 from passing the
        /// prefix test for a base of App.
        /// </summary>
        private string GetUpdateFilePath(string fileName)
        {
            string basePath = Path.GetFullPath(applicationPath).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(applicationPath + @"\" + fileName);
            if (!fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidDataException("Invalid update file name: " + fileName);
            }
            return fullPath;
        }

        private void CreateZipFromByteArray(string fileContentAsBase64, string fileName)
        {
            string filePath = GetUpdateFilePath(fileName);
            // Malformed base64 throws FormatException, which ExecuteUpdate does not retry.
            byte[] fileAsBytes = Convert.FromBase64String(fileContentAsBase64);

            // File may be already present. Delete it if exists
            if (File.Exists(filePath))
            {
                File.Delete(filePath);

                MaintenanceHelper.WriteMaintenanceTraceLogsToFile(@"File exists. Deleted file : " + applicationPath + @"\" + fileName, "19020902", applicationPath);
                MaintenanceHelper.WriteMaintenanceUpdateLogsToFile(@"File exists. Deleted file : " + applicationPath + @"\" + fileName, applicationPath);
            }

            using (FileStream fileStream = new FileStream(filePath, FileMode.Create))
            {
                MaintenanceHelper.WriteMaintenanceUpdateLogsToFile(@"Started writing to zip file: " + applicationPath + @"\" + fileName, applicationPath);
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile(@"Started writing to zip file: " + applicationPath + @"\" + fileName, "19020903", applicationPath);
                fileStream.Write(fileAsBytes, 0, fileAsBytes.Length);
                fileStream.Close();
                MaintenanceHelper.WriteMaintenanceUpdateLogsToFile(@"Completed writing to zip file: " + applicationPath + @"\" + fileName, applicationPath);
                MaintenanceHelper.WriteMaintenanceTraceLogsToFile(@"Completed writing to zip file: " + applicationPath + @"\" + fileName, "19020904", applicationPath);
            }
        }

        private void HashVerifyZipFile(UpdatedFileData updateFileData)
        {
            byte[] fileAsBytes = null;

            using (FileStream fileStream = new FileStream(GetUpdateFilePath(updateFileData.updateFileName), FileMode.Open))
            {
                // An empty file is retried in the same way as a hash mismatch.
                if (fileStream.Length == 0)
                {
                    throw new InvalidDataException("Invalid zip file. 0 KB file found.");
                }
                else
                {
                    fileAsBytes = new byte[fileStream.Length];
                    fileStream.Read(fileAsBytes, 0, Convert.ToInt32(fileStream.Length));
                }
            }

            string sha512Hash = null;

            using (SHA512 sha512Hasher = new SHA512Managed())
            {
                if (fileAsBytes != null)
                {
                    byte[] fileHashAsBytes = sha512Hasher.ComputeHash(fileAsBytes);
                    // The 64-byte digest becomes text by UTF-8 decoding rather than hex. FileHash
                    // must hold the same decoded form for the comparison to match.
                    sha512Hash = Encoding.UTF8.GetString(fileHashAsBytes);
                }
            }

            // Both sides are trimmed and compared ordinally and case-sensitively. A mismatch
            // throws InvalidDataException, so the package is downloaded and written again.
            if (updateFileData.FileHash.Trim() != sha512Hash.Trim())
            {
                throw new InvalidDataException("Hash verification failed for file " + updateFileData.updateFileName + ". " +
                "Expected Hash:" + updateFileData.FileHash + "; " +
                "Original Hash:" + sha512Hash);
            }
            MaintenanceHelper.WriteMaintenanceUpdateLogsToFile("Hash verification succeeded", applicationPath);
            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Hash verification succeeded", "19021001", applicationPath);
        }

        private void StartSelfUpdate(string updateFileName, string updateType)
        {
            // Double quotes are removed so each value stays inside its own quoted argument.
            // SelfUpdate.exe receives the update type first, then the file name.
            string safeUpdateType = (updateType ?? string.Empty).Replace("\"", string.Empty);
            string safeUpdateFileName = (updateFileName ?? string.Empty).Replace("\"", string.Empty);
            ProcessStartInfo startInfo = new ProcessStartInfo(Path.Combine(applicationPath, "SelfUpdate.exe"), "\"" + safeUpdateType + "\"" + " " + "\"" + safeUpdateFileName + "\"");
            startInfo.RedirectStandardOutput = true;
            startInfo.RedirectStandardError = true;
            startInfo.WindowStyle = ProcessWindowStyle.Normal;
            startInfo.UseShellExecute = false;
            MaintenanceHelper.WriteMaintenanceUpdateLogsToFile("Starting SelfUpdate. FileName: " + updateFileName + ";Update Type: " + updateType, applicationPath);
            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Starting SelfUpdate. FileName: " + updateFileName + ";Update Type: " + updateType, "19021002", applicationPath);
            // Blocks the delayed task's thread until SelfUpdate.exe exits.
            Process.Start(startInfo).WaitForExit();
            // Whenever the process returns, "AutoUpdate failed." is appended to the update log,
            // and the flag is forced so the log goes to the server at once.
            MaintenanceHelper.WriteMaintenanceUpdateLogsToFile("AutoUpdate failed.", applicationPath);
            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("AutoUpdate failed.", "19021003", applicationPath);
            isAutoUpdateStatusSendToServer = true;
            SendAutoUpdateLog();
        }
    }
}
