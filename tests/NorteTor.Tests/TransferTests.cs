using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using AtlasConnectEncryption;
using CyveLor;
using NorteTor.Config;
using Xunit;

namespace NorteTor.Tests
{
    [Collection("servers")]
    public class TransferTests
    {
        private readonly ServerFixture servers;
        private readonly string pushFolder = TestFiles.NewFolder(), pullFolder = TestFiles.NewFolder();

        public TransferTests(ServerFixture servers)
        {
            this.servers = servers;
            // The logger is set up in each test instance's constructor, before any transfer runs.
            Utils.InitializeLogger("AtlasConnect", "test");
        }

        /// <summary>Writes the shuttle's section and joins it to its server as the AtlasConnect service does.</summary>
        private (ShuttleConfig shuttle, ServiceConfig service, IPush push, IPull pull) Connect(Server server, Action<Dictionary<string, string>> change = null, string user = "acuser", string password = "acpass")
        {
            var values = TestFiles.Shuttle(server.Url, pushFolder, pullFolder, password);
            values["USER_NAME"] = user;
            // The change runs after the defaults and the user are set, so it can override any
            // entry before the file is written.
            change?.Invoke(values);
            TestFiles.WriteServiceConfig(new Dictionary<string, IDictionary<string, string>> { ["Main"] = values });
            var shuttle = new ShuttleConfig("Main");
            var service = new ServiceConfig();
            shuttle.ACServerVersion = new Version(Transfer.GetServerVersion(service, shuttle));
            shuttle.ServerLoggingOfFileTransfer = shuttle.ACServerVersion >= new Version("4.0.7.20");
            shuttle.Is408AndAboveServer = shuttle.ACServerVersion >= new Version("4.0.8.1");
            return shuttle.ACServerVersion < new Version("4.0.0.1")
                ? (shuttle, service, (IPush)new PushAC1(), (IPull)new PullAC1())
                : (shuttle, service, new PushMain(), new PullMain());
        }

        private string Write(string name, string text)
        {
            string path = Path.Combine(pushFolder, name);
            File.WriteAllText(path, text);
            return path;
        }

        /// <summary>
        /// Names are sorted so that array comparisons do not depend on directory order.
        /// </summary>
        private string[] Pulled() => Directory.GetFiles(pullFolder).Select(Path.GetFileName).OrderBy(n => n).ToArray();

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void FilesArePushedRenamedArchivedAndPulledBack(bool oldServer)
        {
            Server server = oldServer ? servers.Old : servers.Current;
            // Names matching \.txt$ have that part replaced with .hl7, so a.txt is stored as
            // a.hl7, while b.dat keeps its name.
            var (shuttle, service, push, pull) = Connect(server, v => { v["PUSH_MATCH_EXPR"] = "\\.txt$"; v["PUSH_FILE_EXPR"] = ".hl7"; });
            Write("a.txt", "hello world");
            Write("b.dat", "1234");
            Write("empty.txt", "");

            new Push(shuttle, service).PushFiles(push);

            // With ARCHIVE_MODE 1, each file, the empty one included, moves into
            // pushFolder/Archive; GetFiles does not list that subfolder.
            Assert.Empty(Directory.GetFiles(pushFolder));
            Assert.Equal(new[] { "a.txt", "b.dat", "empty.txt" }, Directory.GetFiles(Path.Combine(pushFolder, "Archive")).Select(Path.GetFileName).OrderBy(n => n));
            Assert.Equal("hello world", File.ReadAllText(server.StoredFile("ACUSER", "a.hl7")));
            // The empty file is archived, but it is not stored under its own name and does not
            // come back from the pull.
            Assert.False(File.Exists(server.StoredFile("ACUSER", "empty.txt")));

            new Pull(shuttle, service).PullFiles(pull);

            Assert.Equal(new[] { "a.hl7", "b.dat" }, Pulled());
            Assert.Equal("hello world", File.ReadAllText(Path.Combine(pullFolder, "a.hl7")));
            // PullFiles removes a pulled file from the user's server folder.
            Assert.False(File.Exists(server.StoredFile("ACUSER", "a.hl7")));
        }

        [Fact]
        public void OneNamedFileIsPulled()
        {
            var (shuttle, service, push, pull) = Connect(servers.Current);
            Write("one.txt", "first");
            Write("two.txt", "second");
            new Push(shuttle, service).PushFiles(push);

            // ClientPullFile fetches only the named file; one.txt stays on the server until the
            // call below.
            new Pull(shuttle, service).ClientPullFile(pull, "two.txt");
            Assert.Equal(new[] { "two.txt" }, Pulled());
            Assert.True(File.Exists(servers.Current.StoredFile("ACUSER", "one.txt")));
            new Pull(shuttle, service).ClientPullFile(pull, "one.txt");
        }

        [Fact]
        public void TheRemoteFolderIsListedWithTheUsersRole()
        {
            var (shuttle, service, push, _) = Connect(servers.Current);
            Write("listed.txt", "x");
            new Push(shuttle, service).PushFiles(push);

            // The flag starts true, so the false result shows that DirectoryListing set it for
            // acuser.
            bool isPowerUser = true;
            Assert.Contains("listed.txt", Transfer.DirectoryListing(service, shuttle, ref isPowerUser));
            Assert.False(isPowerUser);
            Assert.Contains("listed.txt", Transfer.OutboxDirectoryListing(service, shuttle).Tables[0].Rows.Cast<System.Data.DataRow>().Select(r => Convert.ToString(r[0])));
            Assert.False(Transfer.IsPowerUser(service, shuttle, new LogShuttleParams("acuser", "Main")));

            // Connecting as acpower rewrites the config file, but the shuttle and service objects
            // built earlier are still used on the last line.
            var (power, powerService, _, _) = Connect(servers.Current, null, "acpower", "acpower1");
            Assert.True(Transfer.IsPowerUser(powerService, power, new LogShuttleParams("acpower", "Main")));
            Assert.Contains("acother", Transfer.GetUsers(powerService, power).Tables[0].Rows.Cast<System.Data.DataRow>().Select(r => Convert.ToString(r[0])));
            new Pull(shuttle, service).ClientPullFile(new PullMain(), "listed.txt");
        }

        [Fact]
        public void FilesAreEncryptedWhilePushedAndDecryptedWhilePulled()
        {
            var (shuttle, service, push, pull) = Connect(servers.Current, v =>
            {
                // The push encrypts with 3DES and the pull decrypts, so only the server's copy is
                // ciphertext.
                v["PUSH_ENCRYPTFILE"] = "True"; v["PUSH_ENCRYPTION_LEVEL"] = "3DES"; v["PULL_DECRYPTFILE"] = "True";
            });
            Write("secret.txt", "patient data");
            new Push(shuttle, service).PushFiles(push);

            string stored = servers.Current.StoredFile("ACUSER", "secret.txt");
            Assert.NotEqual("patient data", File.ReadAllText(stored));
            // The stored file differs from the plain text, yet Encryption.DecryptFile recovers it.
            // The .plain copy is then deleted from the server folder.
            Encryption.DecryptFile(stored, stored + ".plain");
            Assert.Equal("patient data", File.ReadAllText(stored + ".plain"));
            File.Delete(stored + ".plain");

            new Pull(shuttle, service).PullFiles(pull);
            Assert.Equal("patient data", File.ReadAllText(Path.Combine(pullFolder, "secret.txt")));
            // No file with the PULL_TEMP_EXT extension is left once the pull has finished.
            Assert.Empty(Directory.GetFiles(pullFolder, "*.creating"));
        }

        [Fact]
        public void OnlyAPowerUserPushesASingleFileToACustomFolder()
        {
            var (shuttle, service, push, pull) = Connect(servers.Current, v => v["REMOTE_PUSH_FOLDER"] = "\\ACOTHER\\INBOX");
            new Push(shuttle, service).ClientPushFile(push, Write("mine.txt", "x"));
            // acuser is not a power user, and after the push the custom remote folder has been
            // cleared to empty.
            Assert.Equal("", shuttle.RemotePushFolder);
            new Pull(shuttle, service).ClientPullFile(pull, "mine.txt");
        }

        [Fact]
        public void AFileThatFailsDecryptionIsNotPushedToAnOldServer()
        {
            var (shuttle, service, push, _) = Connect(servers.Old, v => v["PUSH_DECRYPTFILE"] = "True");
            string file = Write("plain.txt", "not encrypted");
            // Decrypting a plain file throws, so the file stays in the push folder and nothing
            // reaches the old server.
            Assert.Throws<System.Security.Cryptography.CryptographicException>(() => new Push(shuttle, service).PushFiles(push));
            Assert.True(File.Exists(file));
            Assert.False(File.Exists(servers.Old.StoredFile("ACUSER", "plain.txt")));
        }

        [Fact]
        public void AFileKeptAfterPushStaysInThePushFolderOfAnOldServersShuttle()
        {
            var (shuttle, service, push, pull) = Connect(servers.Old, v => v["ARCHIVE_MODE"] = "6");
            string file = Write("keep.txt", "kept");
            new Push(shuttle, service).PushFiles(push);
            // ARCHIVE_MODE 6 leaves the pushed file where it was.
            Assert.True(File.Exists(file));
            new Pull(shuttle, service).ClientPullFile(pull, "keep.txt");
        }

        [Fact]
        public void ATempFileLeftByAnInterruptedPullIsRestoredByTheNextRun()
        {
            var (shuttle, service, push, pull) = Connect(servers.Old, v => { v["PULL_FILE_EXPR"] = "$1$2$3"; v["TEMP_EXTENSION_APPEND"] = "False"; });
            Write("kept.csv", "first");
            new Push(shuttle, service).PushFiles(push);
            new Pull(shuttle, service).PullFiles(pull);
            // This writes a temp file as an interrupted pull would leave it. After CleanUp, only
            // kept.csv is left and it holds the temp file's text.
            File.WriteAllText(Path.Combine(pullFolder, "kept.creating"), "second");

            // A new PullAC1 is set up with InitializeParams, as a restarted service would do.
            // InitializeParams takes the config by ref, so it needs a local variable.
            var restarted = new PullAC1();
            IShuttleConfig config = shuttle;
            restarted.InitializeParams(service, ref config, new LogShuttleParams("acuser", "Main"));
            restarted.CleanUp();
            Assert.Equal(new[] { "kept.csv" }, Pulled());
            Assert.Equal("second", File.ReadAllText(Path.Combine(pullFolder, "kept.csv")));
        }

        [Fact]
        public void AWrongPasswordFailsEveryAttemptAndKeepsTheFile()
        {
            // Connect is used only for service and push; the section is then rewritten with a
            // wrong password.
            var (_, service, push, _) = Connect(servers.Current);
            var values = TestFiles.Shuttle(servers.Current.Url, pushFolder, pullFolder, "wrong");
            values["USER_NAME"] = "acuser";
            TestFiles.WriteServiceConfig(new Dictionary<string, IDictionary<string, string>> { ["Main"] = values });
            string file = Write("kept.txt", "data");
            var shuttle = new ShuttleConfig("Main") { Is408AndAboveServer = true };
            Assert.Throws<System.Web.Services.Protocols.SoapException>(() => new Push(shuttle, service).PushFiles(push));
            Assert.True(File.Exists(file));
        }

        [Fact]
        public void TheClientsSystemInfoReachesTheServer()
        {
            var (shuttle, service, _, _) = Connect(servers.Current);
            // The server writes what it receives to .server/clientinfo.xml in its data folder. The
            // install id there is the decrypted INSTALL-1 that WriteServiceConfig stored.
            Transfer.WriteClientSystemInfo(service, shuttle, false);
            string info = File.ReadAllText(Path.Combine(servers.Current.DataFolder, ".server", "clientinfo.xml"));
            Assert.Contains(Environment.MachineName, info);
            Assert.Contains("<InstallId>INSTALL-1</InstallId>", info);
            Assert.Contains("<UserName>acuser</UserName>", info);
        }
    }
}
