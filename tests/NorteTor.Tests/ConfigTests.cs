/*
 * Checks that the config classes read their settings from the files TestFiles writes into the
 * program's folder. Each test writes a config file first and only then builds the config object,
 * because the object reads the file when it is built. ShuttleConfig reads one named section and
 * must give back values stored with Encryption.Encrypt as plain text. ServiceConfig is read inside
 * a second application domain through ServiceConfigReader, and ClientConfig is read from its own
 * file.
 */
using System;
using System.Collections.Generic;
using AtlasConnectEncryption;
using CyveLor;
using NorteTor.Config;
using Xunit;

namespace NorteTor.Tests
{
    public class ConfigTests
    {
        [Fact]
        public void AShuttleIsReadFromItsSectionWithPlainAndEncryptedValues()
        {
            // The shuttle starts from TestFiles.Shuttle's defaults, such as USER_NAME "client" and
            // FILE_CHUNK_SIZE "4", which the asserts below check. The entries set next replace
            // those defaults.
            var shuttle = TestFiles.Shuttle("http://localhost:1/FileTransfer.asmx", "C:\\push", "C:\\pull");
            // The password and the push-encrypt flag are stored encrypted, but the asserts expect
            // their plain meanings: "secret", and Encrypt for the push direction.
            shuttle["USER_PASSWORD"] = Encryption.Encrypt("secret");
            shuttle["PUSH_ENCRYPTFILE"] = Encryption.Encrypt("True");
            shuttle["PUSH_ENCRYPTION_LEVEL"] = "AES";
            shuttle["ARCHIVE_MODE"] = "3";
            TestFiles.WriteServiceConfig(new Dictionary<string, IDictionary<string, string>> { ["Main"] = shuttle });

            IShuttleConfig config = new ShuttleConfig("Main");
            Assert.Equal("client", config.UserName);
            Assert.Equal("secret", config.Password);
            Assert.Equal(4, config.FileChunkSize);
            Assert.Equal(Utils.EncryptDecrypt.Encrypt, config.PushEncryptDecrypt);
            // The section sets no PULL_DECRYPTFILE, so the pull direction stays None.
            Assert.Equal(Utils.EncryptDecrypt.None, config.PullEncryptDecrypt);
            // Archive mode 3 zips the archive folder later; each file is first archived as mode 0.
            Assert.Equal(0, config.TempArchiveMode);
            // The pull error folder is the pull folder plus ACError, with a trailing separator.
            Assert.Equal("C:\\pull\\ACError\\", config.PullErrorDirectory);
            // This joins SHUTTLE_INSTALL_ID from appSettings, written encrypted as INSTALL-1, to
            // the section name with a caret.
            Assert.Equal("INSTALL-1^Main", config.ClientShuttleInstallId);
        }

        [Fact]
        public void AMissingShuttleSectionIsAHandledError()
        {
            TestFiles.WriteServiceConfig(new Dictionary<string, IDictionary<string, string>> { ["Main"] = TestFiles.Shuttle("", "", "") });
            // Only a "Main" section exists, so asking for "Missing" has to end in
            // ACHandledException.
            Assert.Throws<ACHandledException>(() => new ShuttleConfig("Missing"));
        }

        /// <summary>
        /// Reads a ServiceConfig in a new application domain: under Mono the first SOAP call of a
        /// domain hides the test assembly's appSettings from ConfigurationManager.
        /// </summary>
        public class ServiceConfigReader : MarshalByRefObject
        {
            /// <summary>
            /// Runs inside the other domain and returns every value as a string, so only a string
            /// array crosses the domain boundary.
            /// </summary>
            public string[] Read()
            {
                IServiceConfig service = new ServiceConfig();
                return new[] { service.ManualProxy.ToString(), service.ProxyAddress, service.Shuttles, service.ACClientServiceName, service.LoopWaitTime.ToString() };
            }
        }

        [Fact]
        public void TheServiceAndClientSettingsComeFromTheirFiles()
        {
            // A non-empty proxy address makes WriteServiceConfig write MANUAL_PROXY as True and
            // NO_PROXY as False.
            TestFiles.WriteServiceConfig(new Dictionary<string, IDictionary<string, string>> { ["Main"] = TestFiles.Shuttle("", "", "") }, "proxy.local");
            // The new domain copies the current setup, so it sees the same base directory and the
            // config file just written.
            var domain = AppDomain.CreateDomain("config", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                var reader = (ServiceConfigReader)domain.CreateInstanceAndUnwrap(typeof(ServiceConfigReader).Assembly.FullName, typeof(ServiceConfigReader).FullName);
                Assert.Equal(new[] { "True", "proxy.local", "Main,Old", "AtlasConnectTest", "0" }, reader.Read());
            }
            finally
            {
                // The domain is unloaded in finally, so it goes away even when an assert fails.
                AppDomain.Unload(domain);
            }

            // ClientConfig reads ZalveTor.exe.config, whose proxy port is always 3128.
            TestFiles.WriteClientConfig("client-proxy.local");
            IServiceConfig client = new ClientConfig();
            Assert.Equal("client-proxy.local", client.ProxyAddress);
            Assert.Equal(3128, client.ProxyPort);
        }
    }
}
