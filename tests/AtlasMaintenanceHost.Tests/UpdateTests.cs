using System;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using CyveLor;
using NorteTor.Config;
using Xunit;

namespace AtlasMaintenanceHost.Tests
{
    /// <summary>TaskClientUpdate as ACUpdateService runs it; SelfUpdate.exe and the AtlasConnect service of this folder.</summary>
    [Collection("client")]
    public class UpdateTests
    {
        private const string AtlasConnect = "AtlasConnectTest";
        private readonly UpdateServer server;

        public UpdateTests(UpdateServer server)
        {
            this.server = server;
        }

        /// <summary>
        /// One file per day; a test remembers its length first and reads only what was appended
        /// after that.
        /// </summary>
        private static string MaintenanceLog => Path.Combine(UpdateServer.UpdateLogs, "MaintenanceLog_" + DateTime.Now.ToString("yyyyMMdd") + ".log");

        /// <summary>With a schedule of today 23:59 fetched, ExecuteUpdate runs as its timer would run it.</summary>
        private static void ExecuteScheduledUpdate()
        {
            // MaintenanceCheck fetches the schedule that ExecuteUpdate then acts on, so the two
            // run in this order on one task.
            var task = new TaskClientUpdate(new ServiceConfig());
            task.MaintenanceCheck();
            task.ExecuteUpdate();
        }

        private static string UpdateLog => Path.Combine(UpdateServer.UpdateLogs, "AutoUpdateLogs.log");

        /// <summary>The update above, left once SelfUpdate runs: the domain is then unloaded, as the stop of ACUpdateService that SelfUpdate makes unloads it.</summary>
        private static void StartScheduledUpdate()
        {
            // ExecuteUpdate runs on its own thread so this method can return while SelfUpdate
            // takes over, which lets InService unload the domain.
            new System.Threading.Thread(ExecuteScheduledUpdate).Start();
            UpdateServer.WaitFor(() => File.Exists(UpdateLog) && File.ReadAllText(UpdateLog).Contains("Starting SelfUpdate"), 60);
        }

        [Fact]
        public void TheUpdateIsDownloadedCheckedAndAppliedWithTheServicesRestarted()
        {
            Utils.ManageWindowsService(AtlasConnect, ServiceControllerStatus.Running);
            Utils.WaitForWindowsService(AtlasConnect, ServiceControllerStatus.Running);
            string lockFile = Path.Combine(UpdateServer.Folder, "AtlasConnectService.lock");
            // The process id in the lock file identifies this run of the service, for comparison
            // after the update.
            string firstProcess = File.ReadAllText(lockFile).Trim();
            // Counted beforehand so the check below can show that no update log was sent during
            // the update.
            int logsSent = server.Received("SendAutoUpdateLogs").Length;
            // With no update log at the start, the waits below match only lines of this update.
            File.Delete(UpdateLog);
            try
            {
                server.Settings(DateTime.Today.ToString("yyyyMMdd") + "T2359");
                var service = new System.Threading.Thread(() => UpdateServer.InService(StartScheduledUpdate));
                service.Start();
                // The stopped service ends at once, and reports no failure of its own.
                Assert.True(service.Join(30000));
                // SelfUpdate writes the completion line after the domain is gone, so this wait
                // goes on past the thread's end.
                Assert.True(UpdateServer.WaitFor(() => File.ReadAllText(UpdateLog).Contains("Auto update completed successfully."), 60));
                Assert.Equal(logsSent, server.Received("SendAutoUpdateLogs").Length);

                // The zip's two entries land in the client folder, with the Docs subfolder kept.
                Assert.Equal("version 1.1", File.ReadAllText(Path.Combine(UpdateServer.Folder, "UpdateReadme.txt")));
                Assert.Equal("notes 1.1", File.ReadAllText(Path.Combine(UpdateServer.Folder, "Docs", "notes.txt")));
                // There is exactly one backup, holding the client program but not the files the
                // update brought.
                string backup = Assert.Single(Directory.GetDirectories(UpdateServer.Folder, "ACBackup_*"));
                Assert.True(File.Exists(Path.Combine(backup, "AtlasConnectService.exe")));
                Assert.False(File.Exists(Path.Combine(backup, "UpdateReadme.txt")));
                Assert.Equal(ServiceControllerStatus.Running, Utils.WindowsServiceStatus(AtlasConnect));
                // A different process id in the lock file shows AtlasConnect was restarted, not
                // just left running.
                Assert.NotEqual(firstProcess, File.ReadAllText(lockFile).Trim());
                string log = File.ReadAllText(UpdateLog);
                Assert.Contains("Hash verification succeeded", log);
                Assert.Contains("Stopped services: " + AtlasConnect, log);
                Assert.DoesNotContain("Exception", log);
            }
            finally
            {
                File.Delete(UpdateLog);
                Utils.ManageWindowsService(AtlasConnect, ServiceControllerStatus.Stopped);
                Utils.WaitForWindowsService(AtlasConnect, ServiceControllerStatus.Stopped);
                foreach (string backup in Directory.GetDirectories(UpdateServer.Folder, "ACBackup_*")) Directory.Delete(backup, true);
                if (Directory.Exists(Path.Combine(UpdateServer.Folder, "Docs"))) Directory.Delete(Path.Combine(UpdateServer.Folder, "Docs"), true);
                File.Delete(Path.Combine(UpdateServer.Folder, "UpdateReadme.txt"));
            }
        }

        [Fact]
        public void AWrongHashIsRefusedRetriedAndReported()
        {
            server.Settings(DateTime.Today.ToString("yyyyMMdd") + "T2359", fileHash: "not the hash");
            // The InvalidDataException thrown inside the service domain crosses into the test
            // domain through DoCallBack.
            Assert.Throws<InvalidDataException>(() => UpdateServer.InService(ExecuteScheduledUpdate));

            string log = server.Received("SendAutoUpdateLogs").Last();
            // Splitting on the phrase gives one more part than it has occurrences, so the sent log
            // must hold four failed checks; for example, a text holding the phrase twice splits
            // into three parts.
            Assert.Equal(4, log.Split(new[] { "Hash verification failed" }, StringSplitOptions.None).Length - 1);
            Assert.Contains("\"ClientUpdateStatus\":false", log);
            // The refused download leaves no backup folder behind.
            Assert.Empty(Directory.GetDirectories(UpdateServer.Folder, "ACBackup_*"));
        }

        [Fact]
        public void AWrongPasswordStopsTheRetriesAndIsLogged()
        {
            server.Settings("", password: "changed");
            int sent = server.Received("SendClientSystemInfo").Length;
            // Today's maintenance log may already hold lines from earlier tests, so only the part
            // after its current length is checked below.
            long logged = File.Exists(MaintenanceLog) ? new FileInfo(MaintenanceLog).Length : 0;
            try
            {
                UpdateServer.InService(() => new TaskClientUpdate(new ServiceConfig()).MaintenanceCheck());
            }
            finally
            {
                // Restores the login the other tests rely on, even if MaintenanceCheck throws.
                server.Settings("");
            }

            string log = File.ReadAllText(MaintenanceLog).Substring((int)logged);
            Assert.Contains("Invalid user credentials", log);
            Assert.DoesNotContain("| 19020705 |", log);
            // With the login refused, no system info reaches the server.
            Assert.Equal(sent, server.Received("SendClientSystemInfo").Length);
        }
    }
}
