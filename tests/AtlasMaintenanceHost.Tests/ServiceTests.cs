using System;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using CyveLor;
using Xunit;

namespace AtlasMaintenanceHost.Tests
{
    /// <summary>
    /// ACUpdateService of this folder, started through the Service Control Manager stand-in, with
    /// an update log waiting, old backups and an old update log: its first round of MaintenanceCheck
    /// and CleanUp.
    /// </summary>
    public sealed class ServiceRun : IDisposable
    {
        public const string ServiceName = "ACUpdateServiceTest";
        /// <summary>
        /// Each backup's name and last write time carry the same age in days.
        /// </summary>
        public readonly string[] Backups = new[] { 1, 40, 50, 60 }.Select(days => Path.Combine(UpdateServer.Folder, "ACBackup_" + DateTime.Now.AddDays(-days).ToString("yyyyMMddHHmmss"))).ToArray();
        public readonly string OldLog = Path.Combine(UpdateServer.UpdateLogs, "AutoUpdateLogs_20000101_0000.log");
        public readonly string NewLog = Path.Combine(UpdateServer.UpdateLogs, "AutoUpdateLogs_" + DateTime.Now.AddDays(-1).ToString("yyyyMMdd") + "_0000.log");
        /// <summary>
        /// Field initializers run before the constructor starts the service, so these are the
        /// counts from before this run. They rely on UpdateServer.Current, which the collection
        /// fixture sets.
        /// </summary>
        public readonly int SystemInfosBefore = UpdateServer.Current.Received("SendClientSystemInfo").Length;
        public readonly int SchedulesBefore = UpdateServer.Current.Received("CheckUpdateSchedule").Length;
        public readonly int ProcessId;

        public ServiceRun()
        {
            for (int i = 0; i < Backups.Length; i++)
            {
                Directory.CreateDirectory(Backups[i]);
                Directory.SetLastWriteTime(Backups[i], DateTime.Now.AddDays(-new[] { 1, 40, 50, 60 }[i]));
            }
            Directory.CreateDirectory(UpdateServer.UpdateLogs);
            File.WriteAllText(OldLog, "old");
            File.SetLastWriteTime(OldLog, DateTime.Now.AddDays(-40));
            File.WriteAllText(NewLog, "recent");
            // A pending update log, which the first test expects the service to send and then
            // delete.
            File.WriteAllText(Path.Combine(UpdateServer.UpdateLogs, "AutoUpdateLogs.log"), "2026-01-01 10:00:00:000 | Auto update completed successfully.");
            UpdateServer.Current.Settings("");
            Utils.ManageWindowsService(ServiceName, ServiceControllerStatus.Running);
            Utils.WaitForWindowsService(ServiceName, ServiceControllerStatus.Running);
            // The service's process id, read from its lock file, is used by Dispose and by the
            // /proc check in the tests.
            ProcessId = int.Parse(File.ReadAllText(Path.Combine(UpdateServer.Folder, "ACUpdateService.lock")).Trim());
        }

        public void Dispose()
        {
            Utils.ManageWindowsService(ServiceName, ServiceControllerStatus.Stopped);
            Utils.WaitForWindowsService(ServiceName, ServiceControllerStatus.Stopped);
            // /proc/<pid> exists while the process lives, so a process still present after 15
            // seconds of waiting is killed.
            if (!UpdateServer.WaitFor(() => !Directory.Exists("/proc/" + ProcessId), 15)) System.Diagnostics.Process.GetProcessById(ProcessId).Kill();
            foreach (string backup in Directory.GetDirectories(UpdateServer.Folder, "ACBackup_*")) Directory.Delete(backup, true);
        }
    }

    [Collection("client")]
    public class ServiceTests : IClassFixture<ServiceRun>
    {
        private readonly UpdateServer server;
        private readonly ServiceRun run;

        public ServiceTests(UpdateServer server, ServiceRun run)
        {
            this.server = server;
            this.run = run;
        }

        [Fact]
        public void SystemInfoAndTheUpdateLogReachTheServerAndTheScheduleIsFetched()
        {
            // Both counts must grow past those taken before the service started, within 90
            // seconds, so the calls checked come from this run.
            Assert.True(UpdateServer.WaitFor(() => server.Received("CheckUpdateSchedule").Length > run.SchedulesBefore && server.Received("SendClientSystemInfo").Length > run.SystemInfosBefore, 90));

            string systemInfo = server.Received("SendClientSystemInfo").Last();
            // The install id is stored encrypted in the config, so finding its plain value shows
            // the service decrypted it; the AtlasConnect config is sent whole in Base64.
            Assert.Contains("\"ClientInstallId\":\"INSTALL-7\"", systemInfo);
            Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(Path.Combine(UpdateServer.Folder, "AtlasConnectService.exe.config"))), systemInfo);
            // The client's version is read without loading its program, which would stay locked against the update.
            Assert.DoesNotContain("AtlasConnectService.exe", File.ReadAllText("/proc/" + run.ProcessId + "/maps"));
            string updateLog = server.Received("SendAutoUpdateLogs").Last();
            Assert.Contains("\"ClientUpdateStatus\":true", updateLog);
            Assert.Contains("2026-01-01 10:00:00:000 | Auto update completed successfully.", updateLog);
            // The local update log is deleted once it has been sent.
            Assert.True(UpdateServer.WaitFor(() => !File.Exists(Path.Combine(UpdateServer.UpdateLogs, "AutoUpdateLogs.log")), 10));
        }

        [Fact]
        public void HousekeepingDeletesOldBackupsPastTheNewestTwoAndOldUpdateLogs()
        {
            // The 40-day-old log being gone shows housekeeping has run; the oldest backup is then
            // given up to 10 more seconds.
            Assert.True(UpdateServer.WaitFor(() => !File.Exists(run.OldLog), 90));
            Assert.True(UpdateServer.WaitFor(() => !Directory.Exists(run.Backups[3]), 10));

            // The 1- and 40-day backups, the newest two, remain, while the 50- and 60-day ones are
            // gone; the log dated yesterday remains.
            Assert.Equal(new[] { true, true, false, false }, run.Backups.Select(Directory.Exists));
            Assert.True(File.Exists(run.NewLog));
        }
    }
}
