/*
 * Starts two local AtlasConnect server processes from the start.sh script under stubs, each
 * reporting its own version. The "servers" collection shares them, so they start once for every
 * test class marked with that collection. Each Server picks a free loopback port and passes the
 * port, a data folder and a version to the script. It then polls GetVersion until the reported
 * version matches. Disposal kills the processes, and it is also hooked to domain unload.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using NorteTor.AtlasConnect;
using Xunit;

namespace NorteTor.Tests
{
    /// <summary>
    /// Two AtlasConnect server stand-ins on this machine: one of the current version and one
    /// older than 4.0.0.1, which the clients serve through PushAC1 and PullAC1.
    /// </summary>
    public sealed class ServerFixture : IDisposable
    {
        public readonly Server Current = new Server("4.1.0.0");
        public readonly Server Old = new Server("3.9.0.0");

        public void Dispose()
        {
            Current.Dispose();
            Old.Dispose();
        }
    }

    /// <summary>
    /// Test classes marked Collection("servers") get this one fixture injected into their
    /// constructors.
    /// </summary>
    [CollectionDefinition("servers")]
    public class ServerCollection : ICollectionFixture<ServerFixture>
    {
    }

    public sealed class Server : IDisposable
    {
        private readonly Process process;
        /// <summary>
        /// This fresh temp folder is passed to the script as ACSERVER_DATA_DIR; StoredFile builds
        /// paths inside it.
        /// </summary>
        public readonly string DataFolder = TestFiles.NewFolder();
        public readonly string Url;

        public Server(string version)
        {
            // The script folder is three levels up from the base directory, under
            // stubs/AtlasConnectServer.
            string site = Path.GetFullPath(Path.Combine(TestFiles.BaseDirectory, "..", "..", "..", "stubs", "AtlasConnectServer"));
            // Binding port 0 lets the OS pick a free port. The listener is stopped right away so
            // the server process can bind that port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Url = "http://localhost:" + port + "/FileTransfer.asmx";

            // UseShellExecute must be false for the EnvironmentVariables set below to be allowed.
            var start = new ProcessStartInfo("sh", $"\"{site}/start.sh\" {port}") { UseShellExecute = false };
            start.EnvironmentVariables["ACSERVER_DATA_DIR"] = DataFolder;
            start.EnvironmentVariables["ACSERVER_VERSION"] = version;
            process = Process.Start(start);
            // This kills the process when the domain unloads, even if the fixture's Dispose is
            // never called.
            AppDomain.CurrentDomain.DomainUnload += (sender, e) => Dispose();

            var watch = Stopwatch.StartNew();
            // The loop ends only when GetVersion returns the requested version. A WebException in
            // the first 60 seconds sleeps 200 ms and retries; after that the filter fails and the
            // exception leaves the constructor.
            while (true)
            {
                try
                {
                    using (var transfer = new FileTransfer { Url = Url })
                        if (transfer.GetVersion("acuser", "acpass", "") == version)
                            return;
                }
                catch (WebException) when (watch.Elapsed < TimeSpan.FromSeconds(60))
                {
                    System.Threading.Thread.Sleep(200);
                }
            }
        }

        /// <summary>
        /// For example, StoredFile("ACUSER", "a.hl7") gives DataFolder/ACUSER/a.hl7.
        /// </summary>
        public string StoredFile(string folder, string name) => Path.Combine(DataFolder, folder, name);

        public void Dispose()
        {
            try
            {
                // Dispose can run twice, from the fixture and from DomainUnload. Kill on a process
                // that has already exited throws InvalidOperationException, which is caught below.
                process.Kill();
                process.WaitForExit(5000);
            }
            catch (InvalidOperationException)
            {
                // Already stopped.
            }
        }
    }
}
