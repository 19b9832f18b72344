/*
 * Writes the config files that the library reads from the program's base directory, and makes
 * fresh temp folders. Shuttle returns a default settings dictionary that callers edit.
 * WriteServiceConfig then turns one or more such dictionaries into appSettings plus one
 * NameValueSectionHandler section each, and WriteClientConfig writes the client's proxy file.
 * Every write replaces the whole file, so the latest call alone decides what the next config
 * object reads.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using AtlasConnectEncryption;

namespace NorteTor.Tests
{
    /// <summary>
    /// Writes the config files the library reads beside the running program (the test folder).
    /// </summary>
    public static class TestFiles
    {
        /// <summary>
        /// This is the current domain's base directory; a domain created with the same setup
        /// information sees the same folder.
        /// </summary>
        public static string BaseDirectory => AppDomain.CurrentDomain.BaseDirectory;

        public static string NewFolder()
        {
            // The "N" format gives 32 hex digits with no hyphens, so each call gets a new,
            // uniquely named folder.
            string folder = Path.Combine(Path.GetTempPath(), "nortetor-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>
        /// Values are XML-escaped, so text with &lt;, &amp;, or quotes, such as an encrypted
        /// string, stays valid inside the attribute; for example a&lt;b becomes a&amp;lt;b.
        /// </summary>
        private static string Adds(IDictionary<string, string> values) =>
            string.Concat(values.Select(v => $"<add key=\"{v.Key}\" value=\"{System.Security.SecurityElement.Escape(v.Value)}\" />"));

        /// <summary>AtlasConnectService.exe.config with one section per shuttle.</summary>
        public static void WriteServiceConfig(IDictionary<string, IDictionary<string, string>> shuttles, string proxyAddress = "")
        {
            // The proxy flags follow the address. An empty address gives NO_PROXY "True" and
            // MANUAL_PROXY "False", and "proxy.local" gives the reverse. SHUTTLES joins the keys
            // with commas, for example "Main".
            var appSettings = new Dictionary<string, string>
            {
                ["SHUTTLES"] = string.Join(",", shuttles.Keys), ["AtlasServiceKey"] = "Test",
                ["SHUTTLE_INSTALL_ID"] = Encryption.Encrypt("INSTALL-1"), ["NO_PROXY"] = (proxyAddress == "").ToString(),
                ["DEFAULT_PROXY"] = "False", ["MANUAL_PROXY"] = (proxyAddress != "").ToString(), ["PROXYADDRESS"] = proxyAddress, ["PROXY_PORT"] = "",
            };
            // Each shuttle key is used both as a declared section name and as an element name, so
            // a key must be a valid XML element name.
            File.WriteAllText(Path.Combine(BaseDirectory, "atlasconnectservice.exe.config"),
                "<?xml version=\"1.0\" encoding=\"utf-8\"?><configuration><configSections>" +
                string.Concat(shuttles.Keys.Select(s => $"<section name=\"{s}\" type=\"System.Configuration.NameValueSectionHandler\" />")) +
                "</configSections><appSettings>" + Adds(appSettings) + "</appSettings>" +
                string.Concat(shuttles.Select(s => $"<{s.Key}>{Adds(s.Value)}</{s.Key}>")) + "</configuration>");
        }

        public static void WriteClientConfig(string proxyAddress)
        {
            // Only the address varies here; NO_PROXY, MANUAL_PROXY and port 3128 are fixed.
            File.WriteAllText(Path.Combine(BaseDirectory, "ZalveTor.exe.config"),
                "<configuration><appSettings><add key=\"NO_PROXY\" value=\"False\" /><add key=\"MANUAL_PROXY\" value=\"True\" />" +
                $"<add key=\"PROXYADDRESS\" value=\"{proxyAddress}\" /><add key=\"PROXY_PORT\" value=\"3128\" /></appSettings></configuration>");
        }

        /// <summary>A shuttle's settings: push and pull through the given folders of the server at url.</summary>
        public static Dictionary<string, string> Shuttle(string url, string pushFolder, string pullFolder, string password = "secret")
        {
            // ARCHIVE_DIRECTORY is built from pushFolder, so an empty pushFolder gives the
            // relative path "Archive". The password is written as given; callers that need it
            // encrypted replace it themselves.
            return new Dictionary<string, string>
            {
                ["URL"] = url, ["USER_NAME"] = "client", ["USER_PASSWORD"] = password, ["SITE_ID"] = "Site1",
                ["PUSH_FILES"] = "True", ["PUSH_DIRECTORY"] = pushFolder, ["PUSH_SEARCH_PATTERN"] = "*.*", ["PUSH_HOLD_DOWN_LOOP"] = "1",
                ["PUSH_MATCH_EXPR"] = "", ["PUSH_FILE_EXPR"] = "", ["ARCHIVE_MODE"] = "1", ["ARCHIVE_DIRECTORY"] = Path.Combine(pushFolder, "Archive"),
                ["FILE_CHUNK_SIZE"] = "4", ["PULL_FILES"] = "True", ["PULL_DIRECTORY"] = pullFolder, ["PULL_SEARCH_PATTERN"] = "*.*",
                ["PULL_TEMP_EXT"] = ".creating", ["PULL_HOLD_DOWN_LOOP"] = "1", ["PULL_MATCH_EXPR"] = "", ["PULL_FILE_EXPR"] = "",
                ["REMOTE_PUSH_FOLDER"] = "", ["REMOTE_PULL_FOLDER"] = "",
            };
        }
    }
}
