using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Xml.Linq;
using AtlasConnectEncryption;
using Xunit;

namespace AtlasMaintenanceHost.Tests
{
    /// <summary>
    /// A client machine in this test's folder (AtlasConnectService.exe.config with the service key
    /// "Test" and ACUpdateService.exe.config) against the update server stand-in on a free port with its own data folder.
    /// </summary>
    public sealed class UpdateServer : IDisposable
    {
        public static readonly string Folder = AppDomain.CurrentDomain.BaseDirectory;
        public static readonly string UpdateLogs = Path.Combine(Folder, "Logs", "Update");
        public readonly string DataFolder = Path.Combine(Path.GetTempPath(), "autoupdate-" + Guid.NewGuid().ToString("N"));
        public static UpdateServer Current;
        private readonly Process process;

        public UpdateServer()
        {
            // Set first so that class fixtures built later in the collection can reach this
            // instance.
            Current = this;
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Directory.CreateDirectory(DataFolder);
            // MaintenanceHost.StartService makes the update log folder before its tasks run.
            if (Directory.Exists(UpdateLogs)) Directory.Delete(UpdateLogs, true);
            Directory.CreateDirectory(UpdateLogs);
            Settings("");
            string site = Path.GetFullPath(Path.Combine(Folder, "..", "..", "..", "stubs", "AutoUpdateServer"));
            process = Process.Start(new ProcessStartInfo("sh", $"\"{site}/start.sh\" {port} \"{DataFolder}\"") { UseShellExecute = false });
            AppDomain.CurrentDomain.DomainUnload += (sender, e) => Dispose();

            var appSettings = new XElement("appSettings", new[] {
                new[] { "SHUTTLES", "" }, new[] { "AtlasServiceKey", "Test" }, new[] { "SHUTTLE_INSTALL_ID", Encryption.Encrypt("INSTALL-7") }, new[] { "LOOP_WAIT_TIME", "1" },
                new[] { "NO_PROXY", "True" }, new[] { "DEFAULT_PROXY", "False" }, new[] { "MANUAL_PROXY", "False" }, new[] { "AUTOUPDATE_URL", "http://127.0.0.1:" + port + "/" },
                new[] { "AUTOUPDATE_USERNAME", "updateuser" }, new[] { "AUTOUPDATE_PASSWORD", Encryption.Encrypt("updatepass") } }
                .Select(s => new XElement("add", new XAttribute("key", s[0]), new XAttribute("value", s[1]))));
            new XDocument(new XElement("configuration", appSettings)).Save(Path.Combine(Folder, "atlasconnectservice.exe.config"));
            // Only appSettings is replaced in the service's own config; its other sections are
            // kept.
            XDocument updateConfig = XDocument.Load(Path.Combine(Folder, "ACUpdateService.exe.config"));
            updateConfig.Root.Elements("appSettings").Remove();
            updateConfig.Root.AddFirst(appSettings);
            updateConfig.Save(Path.Combine(Folder, "ACUpdateService.exe.config"));
            Assert.True(WaitFor(() => { try { new WebClient().UploadString("http://127.0.0.1:" + port + "/token", "grant_type=password"); } catch (WebException ex) { return ex.Response != null; } return true; }, 30));
        }

        /// <summary>Runs MaintenanceHost's code as ACUpdateService.exe does: from this folder, with its config.</summary>
        public static void InService(CrossAppDomainDelegate action)
        {
            // ApplicationBase and ConfigurationFile make the domain load assemblies and read
            // appSettings from this folder. The domain is unloaded even when action throws, and
            // that exception reaches the caller.
            AppDomain service = AppDomain.CreateDomain("ACUpdateService", null, new AppDomainSetup { ApplicationBase = Folder, ConfigurationFile = Path.Combine(Folder, "ACUpdateService.exe.config") });
            try
            {
                service.DoCallBack(action);
            }
            finally
            {
                AppDomain.Unload(service);
            }
        }

        /// <summary>What the update server serves: the schedule, the update zip of UpdateReadme.txt and Docs/notes.txt, the login and the hash on record.</summary>
        public void Settings(string scheduledUpdateTime, string password = "updatepass", string fileHash = null)
        {
            string zip = Path.Combine(DataFolder, "ACUpdate_1.1.zip");
            // The zip is built once per data folder, while settings.json is rewritten on every
            // call, so changing the schedule, password or hash leaves the same zip served.
            if (!File.Exists(zip))
                using (var archive = System.IO.Compression.ZipFile.Open(zip, System.IO.Compression.ZipArchiveMode.Create))
                {
                    using (var writer = new StreamWriter(archive.CreateEntry("UpdateReadme.txt").Open())) writer.Write("version 1.1");
                    using (var writer = new StreamWriter(archive.CreateEntry("Docs/notes.txt").Open())) writer.Write("notes 1.1");
                }
            File.WriteAllText(Path.Combine(DataFolder, "settings.json"), Newtonsoft.Json.JsonConvert.SerializeObject(new {
                UserName = "updateuser", Password = password, ScheduledUpdateTime = scheduledUpdateTime, FrameworkPrerequisite = "4.6",
                UpdateType = "Full", UpdateFile = "ACUpdate_1.1.zip", UpdateVersionName = "1.1", FileHash = fileHash }));
        }

        /// <summary>The bodies the server has received for one call, oldest first.</summary>
        public string[] Received(string call)
        {
            // Sorts by the number after the last underscore as an integer, so call_10 comes after
            // call_9 rather than before call_2 as a text sort would place it.
            return Directory.GetFiles(Path.Combine(DataFolder, "received"), call + "_*").OrderBy(f => int.Parse(Path.GetFileNameWithoutExtension(f).Split('_').Last())).Select(File.ReadAllText).ToArray();
        }

        /// <summary>
        /// Checks condition every 250 ms and returns true as soon as it holds, or false once more
        /// than the given seconds have passed with it false; an exception from condition
        /// propagates.
        /// </summary>
        public static bool WaitFor(Func<bool> condition, int seconds)
        {
            var watch = Stopwatch.StartNew();
            while (!condition())
            {
                if (watch.Elapsed.TotalSeconds > seconds) return false;
                System.Threading.Thread.Sleep(250);
            }
            return true;
        }

        public void Dispose()
        {
            try
            {
                process.Kill();
                process.WaitForExit(5000);
                Directory.Delete(DataFolder, true);
            }
            catch (InvalidOperationException)
            {
                // Already stopped.
            }
        }
    }

    /// <summary>
    /// Every class in the "client" collection shares one UpdateServer, and xUnit runs that
    /// collection's tests one at a time.
    /// </summary>
    [CollectionDefinition("client")]
    public class ClientCollection : ICollectionFixture<UpdateServer>
    {
    }
}
