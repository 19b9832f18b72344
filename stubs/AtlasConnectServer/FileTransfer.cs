// Stand-in for the AtlasConnect server, which these machines lack: the SOAP web service
// FileTransfer (binding FileTransferSoap, namespace http://tempuri.org/AtlasConnect/Service1,
// document/literal) with only the web methods the client calls. Served as FileTransfer.asmx by
// start.sh (Host.cs).
//
// Settings (environment variable first, then web.config appSettings):
//   ACSERVER_DATA_DIR   / DataFolder     folder holding the user folders (and .server/)
//   ACSERVER_VERSION    / ServerVersion  string returned by GetVersion
//   ACSERVER_USERS_FILE / UsersFile      users file (users.xml); relative paths are taken
//                                        from this site's folder
//
// Data folder layout:
//   <data>/<folder>/...           user folders; a pushed file is published here and listed,
//                                 pulled and archived from here
//   <data>/.server/incoming/<user>/<folder>/<name>   files being pushed (chunks so far)
//   <data>/.server/archive/<folder>/<name>           pulled and confirmed files
//   <data>/.server/eventlog.txt, heartbeat.txt, clientinfo.xml
// Remote folder names: "\USER\INBOX" and "\USER\OUTBOX" (USER a name from the users file, any
// case) mean that user's Inbox and Outbox folders from the users file; any other name is a path
// below the data folder ("\" or "/" separated, matched without regard to case). An empty name
// means the caller's Inbox (push) or Outbox (pull). Only power users may name folders other than
// their own Inbox and Outbox; for other users such a name is ignored and the default is used,
// as the client itself does once it knows the role.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using System.Xml;
using AtlasConnectEncryption;

namespace AtlasConnectServer
{
    [WebService(Namespace = Ns)]
    [WebServiceBinding(Name = "FileTransferSoap", Namespace = Ns)]
    public partial class FileTransfer : WebService
    {
        private const string Ns = "http://tempuri.org/AtlasConnect/Service1";
        private const string HeartBeatFile = "|NoFile|";
        private static readonly object Sync = new object();

        // ---------------------------------------------------------------- web methods

        [WebMethod]
        [SoapDocumentMethod(Ns + "/GetVersion", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string GetVersion(string UserName, string Password, string ShuttleInstallID)
        {
            Authenticate(UserName, Password);
            return Setting("ACSERVER_VERSION", "ServerVersion", "4.0.8.1");
        }

        [WebMethod]
        [SoapDocumentMethod(Ns + "/Getrole", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool Getrole(string UserName, string Password, string ShuttleInstallID)
        {
            return Authenticate(UserName, Password).PowerUser;
        }

        /// <summary>One table, column USER (what the client reads): every user for a power user, the caller alone otherwise.</summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/ParseUserFile", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public DataSet ParseUserFile(string UserName, string Password, string ShuttleInstallId)
        {
            AcUser user = Authenticate(UserName, Password);
            var table = new DataTable("USERS");
            table.Columns.Add("USER", typeof(string));
            foreach (AcUser u in LoadUsers())
            {
                if (user.PowerUser || u.Name.Equals(user.Name, StringComparison.OrdinalIgnoreCase))
                    table.Rows.Add(u.Name);
            }
            var ds = new DataSet("Users");
            ds.Tables.Add(table);
            ds.AcceptChanges();
            return ds;
        }

        [WebMethod]
        [SoapDocumentMethod(Ns + "/DirectoryListing", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string[] DirectoryListing(string UserName, string Password, string FileExtension, string RemPullFldr, ref bool IsPowerUser, string ShuttleInstallID)
        {
            AcUser user = Authenticate(UserName, Password);
            IsPowerUser = user.PowerUser;
            lock (Sync)
                return ListFiles(ResolveFolder(user, RemPullFldr, false), FileExtension);
        }

        /// <summary>One table, first column FILE (the client reads column 0 / "FILE").</summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/OutboxDirectoryListing", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public DataSet OutboxDirectoryListing(string UserName, string Password, string Directory, string FileExtension, string RemPullFldr, string ShuttleInstallID)
        {
            AcUser user = Authenticate(UserName, Password);
            var table = new DataTable("FILES");
            table.Columns.Add("FILE", typeof(string));
            lock (Sync)
            {
                foreach (string name in ListFiles(ResolveFolder(user, RemPullFldr, false), FileExtension))
                    table.Rows.Add(name);
            }
            var ds = new DataSet("Outbox");
            ds.Tables.Add(table);
            ds.AcceptChanges();
            return ds;
        }

        /// <summary>
        /// Writes one chunk of a pushed file to its incoming file: CreateNew/Create (the first
        /// chunk) start it afresh, Append adds. Only the file name of the client's FilePath is
        /// used. Count is the client's chunk size, so at most array.Length - Offset bytes are
        /// written. FilePath "|NoFile|" is the client's heartbeat: it is only recorded.
        /// </summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/WriteFile", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void WriteFile(string FilePath, FileMode FileMode, [System.Xml.Serialization.XmlElement(DataType = "base64Binary")] byte[] array, long Offset, long Count, string UserName, string Password, long TransmissionInterval, string RemPushFldr, string ShuttleInstallID)
        {
            AcUser user = Authenticate(UserName, Password);
            lock (Sync)
            {
                if (FilePath == HeartBeatFile)
                {
                    AppendLine("heartbeat.txt", Now() + "\t" + user.Name + "\t" + ShuttleInstallID);
                    return;
                }
                string incoming = IncomingPath(user, ResolveFolder(user, RemPushFldr, true), FilePath);
                bool append = FileMode == FileMode.Append || FileMode == FileMode.Open || FileMode == FileMode.OpenOrCreate;
                using (var fs = new FileStream(incoming, append ? FileMode.Append : FileMode.Create, FileAccess.Write, FileShare.None))
                {
                    if (array != null && Offset >= 0 && Offset < array.Length)
                    {
                        long n = Math.Min(Count < 0 ? 0 : Count, array.Length - Offset);
                        fs.Write(array, (int)Offset, (int)n);
                    }
                }
            }
        }

        /// <summary>
        /// Compares Hash with the hash of the last Count bytes of the incoming file (the chunk just
        /// written). With Eos and a match the file is complete and is published as newFname in
        /// the push folder.
        /// </summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/WriteFileHashCheck", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool WriteFileHashCheck(string FilePath, string Hash, int Count, bool Eos, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId)
        {
            AcUser user = Authenticate(UserName, Password);
            lock (Sync)
            {
                Folder folder = ResolveFolder(user, RemPushFldr, true);
                string incoming = IncomingPath(user, folder, FilePath);
                if (!File.Exists(incoming) || Count < 0)
                    return false;
                byte[] last;
                using (var fs = new FileStream(incoming, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    if (Count > fs.Length)
                        return false;
                    last = new byte[Count];
                    fs.Seek(fs.Length - Count, SeekOrigin.Begin);
                    ReadFully(fs, last);
                }
                if (!string.Equals(Encryption.ComputeHash(last), Hash, StringComparison.Ordinal))
                    return false;
                if (Eos)
                    Publish(incoming, folder, string.IsNullOrEmpty(newFname) ? FileNameOf(FilePath) : newFname);
                return true;
            }
        }

        /// <summary>Older clients: compares Hash with the whole incoming file's hash; a match publishes it as newFname, a mismatch discards it.</summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/ConfirmPush", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool ConfirmPush(string FilePath, string Hash, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId)
        {
            AcUser user = Authenticate(UserName, Password);
            lock (Sync)
            {
                Folder folder = ResolveFolder(user, RemPushFldr, true);
                string incoming = IncomingPath(user, folder, FilePath);
                if (!File.Exists(incoming))
                    return false;
                if (!string.Equals(HashOfFile(incoming), Hash, StringComparison.Ordinal))
                {
                    File.Delete(incoming);
                    return false;
                }
                Publish(incoming, folder, string.IsNullOrEmpty(newFname) ? FileNameOf(FilePath) : newFname);
                return true;
            }
        }

        /// <summary>
        /// Returns chunk number TransmissionInterval (0-based, as the client counts) of ChunckSize
        /// bytes; true (EOF) with the last chunk. An empty file comes back as EOF with size 0 and
        /// an empty array, and is archived at once (the client does not confirm empty files).
        /// </summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/GetFile", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool GetFile(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, [System.Xml.Serialization.XmlElement(DataType = "base64Binary")] ref byte[] array, ref long RemoteFileSize, string RemPullFldr, string ShuttleInstallID)
        {
            AcUser user = Authenticate(UserName, Password);
            lock (Sync)
            {
                Folder folder = ResolveFolder(user, RemPullFldr, false);
                string path = FindFile(folder, FileName);
                if (path == null)
                    throw Fault("File \"" + FileName + "\" not found in remote folder \"" + folder.Name + "\".", false);
                long size = new FileInfo(path).Length;
                RemoteFileSize = size;
                if (size == 0)
                {
                    array = new byte[0];
                    Archive(path, folder);
                    return true;
                }
                bool eof;
                array = ReadChunk(path, ChunckSize, TransmissionInterval, out eof);
                return eof;
            }
        }

        [WebMethod]
        [SoapDocumentMethod(Ns + "/GetFileHashCheckWithoutArchive", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool GetFileHashCheckWithoutArchive(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, string Hash, string RemPullFldr, string ShuttleInstallID)
        {
            AcUser user = Authenticate(UserName, Password);
            lock (Sync)
            {
                string path = FindFile(ResolveFolder(user, RemPullFldr, false), FileName);
                if (path == null)
                    return false;
                bool eof;
                byte[] chunk = ReadChunk(path, ChunckSize, TransmissionInterval, out eof);
                return string.Equals(Encryption.ComputeHash(chunk), Hash, StringComparison.Ordinal);
            }
        }

        /// <summary>
        /// Archives a pulled file (it leaves the listing). Hash null or empty (current clients):
        /// archive. A hash (older clients): archive only when it equals the whole file's hash.
        /// False when the file is not there or the hash differs.
        /// </summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/ConfirmPull", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool ConfirmPull(string FilePath, string Hash, string UserName, string Password, string RemPullFldr, string ShuttleInstallId)
        {
            AcUser user = Authenticate(UserName, Password);
            lock (Sync)
            {
                Folder folder = ResolveFolder(user, RemPullFldr, false);
                string path = FindFile(folder, FilePath);
                if (path == null)
                    return false;
                if (!string.IsNullOrEmpty(Hash) && !string.Equals(HashOfFile(path), Hash, StringComparison.Ordinal))
                    return false;
                Archive(path, folder);
                return true;
            }
        }

        /// <summary>
        /// Merges the client's data set into .server/clientinfo.xml. The call carries no separate
        /// credentials: each row's UserName must be a known user and a non-empty Password must be
        /// right (clients blank it for servers below 5.0.0.1). Passwords are not stored.
        /// </summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/WriteACClientComputerInfo", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void WriteACClientComputerInfo(DataSet systemInfo)
        {
            if (systemInfo == null || systemInfo.Tables.Count == 0)
                throw Fault("No client information sent.", true);
            foreach (DataTable table in systemInfo.Tables)
            {
                if (!table.Columns.Contains("UserName"))
                    throw Fault("Client information has no UserName column.", true);
                foreach (DataRow row in table.Rows)
                {
                    string password = table.Columns.Contains("Password") ? Convert.ToString(row["Password"]) : string.Empty;
                    AcUser user = FindUser(Convert.ToString(row["UserName"]));
                    if (user == null || (password.Length > 0 && password != user.Password))
                        throw Fault("Invalid Password for the User \"" + Convert.ToString(row["UserName"]) + "\".", true);
                    if (table.Columns.Contains("Password"))
                        row["Password"] = string.Empty;
                }
            }
            lock (Sync)
            {
                string file = Path.Combine(ServerDir(), "clientinfo.xml");
                var all = new DataSet("ClientInfo");
                if (File.Exists(file))
                    all.ReadXml(file, XmlReadMode.ReadSchema);
                var received = systemInfo.Copy();
                foreach (DataTable table in received.Tables)
                {
                    if (!table.Columns.Contains("Received"))
                        table.Columns.Add("Received", typeof(string));
                    foreach (DataRow row in table.Rows)
                        row["Received"] = Now();
                }
                all.Merge(received, false, MissingSchemaAction.Add);
                all.WriteXml(file, XmlWriteMode.WriteSchema);
            }
        }

        /// <summary>Appends the entry to .server/eventlog.txt.</summary>
        [WebMethod]
        [SoapDocumentMethod(Ns + "/WriteToEventLog", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void WriteToEventLog(string UserName, string Password, string strSource, string strLogEntry, System.Diagnostics.EventLogEntryType eType, string ShuttleInstallId)
        {
            AcUser user = Authenticate(UserName, Password);
            lock (Sync)
            {
                AppendLine("eventlog.txt", "=== " + Now() + "\tuser=" + user.Name + "\tsource=" + strSource + "\ttype=" + eType + "\tshuttle=" + ShuttleInstallId
                    + Environment.NewLine + (strLogEntry ?? string.Empty));
            }
        }

        // ---------------------------------------------------------------- settings and users

        private class AcUser
        {
            public string Name;
            public string Password;
            public bool PowerUser;
            public string Inbox;
            public string Outbox;
        }

        private class Folder
        {
            public string Name;     // relative to the data folder, "/" separated, as found on disk
            public string FullPath;
        }

        private static string Setting(string envName, string appSettingName, string fallback)
        {
            string value = Environment.GetEnvironmentVariable(envName);
            if (string.IsNullOrEmpty(value))
                value = ConfigurationManager.AppSettings[appSettingName];
            return string.IsNullOrEmpty(value) ? fallback : value;
        }

        private static string SitePath(string path)
        {
            return Path.IsPathRooted(path) ? path : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path);
        }

        private static string DataDir()
        {
            string dir = SitePath(Setting("ACSERVER_DATA_DIR", "DataFolder", "/tmp/AtlasConnectServer/data"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        private static string ServerDir()
        {
            string dir = Path.Combine(DataDir(), ".server");
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>Read on every call, so a test may change the users file while the server runs.</summary>
        private static List<AcUser> LoadUsers()
        {
            string file = SitePath(Setting("ACSERVER_USERS_FILE", "UsersFile", "users.xml"));
            var doc = new XmlDocument();
            doc.Load(file);
            var users = new List<AcUser>();
            foreach (XmlElement e in doc.SelectNodes("/Users/User"))
            {
                var u = new AcUser
                {
                    Name = e.GetAttribute("Name"),
                    Password = e.GetAttribute("Password"),
                    PowerUser = string.Equals(e.GetAttribute("PowerUser"), "true", StringComparison.OrdinalIgnoreCase),
                    Inbox = e.GetAttribute("Inbox"),
                    Outbox = e.GetAttribute("Outbox"),
                };
                if (u.Inbox.Length == 0) u.Inbox = u.Name + "/INBOX";
                if (u.Outbox.Length == 0) u.Outbox = u.Name + "/OUTBOX";
                users.Add(u);
            }
            return users;
        }

        private static AcUser FindUser(string name)
        {
            if (string.IsNullOrEmpty(name))
                return null;
            return LoadUsers().FirstOrDefault(u => u.Name.Equals(name.Trim(), StringComparison.OrdinalIgnoreCase));
        }

        private static AcUser Authenticate(string userName, string password)
        {
            AcUser user = FindUser(userName);
            if (user == null || password == null || password != user.Password)
                throw Fault("Invalid Password for the User \"" + userName + "\".", true);
            return user;
        }

        private static SoapException Fault(string message, bool clientFault)
        {
            return new SoapException(message, clientFault ? SoapException.ClientFaultCode : SoapException.ServerFaultCode);
        }

        // ---------------------------------------------------------------- folders and files

        private static List<string> Segments(string folder)
        {
            var segments = new List<string>();
            foreach (string s in (folder ?? string.Empty).Split('\\', '/'))
            {
                string seg = s.Trim();
                if (seg.Length == 0 || seg == ".")
                    continue;
                if (seg.StartsWith(".") || seg.IndexOf('\0') >= 0)
                    throw Fault("Invalid remote folder \"" + folder + "\".", true);
                segments.Add(seg);
            }
            return segments;
        }

        private static string Key(IEnumerable<string> segments)
        {
            return string.Join("/", segments).ToUpperInvariant();
        }

        /// <summary>"\USER\INBOX" / "\USER\OUTBOX" map to that user's folders; anything else is a path below the data folder.</summary>
        private static List<string> LogicalToSegments(string folder)
        {
            List<string> segments = Segments(folder);
            if (segments.Count == 2)
            {
                string box = segments[1].ToUpperInvariant();
                if (box == "INBOX" || box == "OUTBOX")
                {
                    AcUser owner = FindUser(segments[0]);
                    if (owner != null)
                        return Segments(box == "INBOX" ? owner.Inbox : owner.Outbox);
                }
            }
            return segments;
        }

        private static Folder ResolveFolder(AcUser user, string requested, bool push)
        {
            List<string> own = Segments(push ? user.Inbox : user.Outbox);
            List<string> segments = own;
            if (!string.IsNullOrWhiteSpace(requested))
            {
                segments = LogicalToSegments(requested);
                string key = Key(segments);
                bool isOwn = key == Key(Segments(user.Inbox)) || key == Key(Segments(user.Outbox));
                if (segments.Count == 0 || (!user.PowerUser && !isOwn))
                    segments = own;
            }
            return FindOrCreateDir(DataDir(), segments);
        }

        /// <summary>Each segment matches an existing directory without regard to case, else it is created as given.</summary>
        private static Folder FindOrCreateDir(string root, IEnumerable<string> segments)
        {
            string path = root;
            var names = new List<string>();
            foreach (string seg in segments)
            {
                string found = Directory.Exists(path)
                    ? Directory.GetDirectories(path).Select(Path.GetFileName).FirstOrDefault(d => d.Equals(seg, StringComparison.OrdinalIgnoreCase))
                    : null;
                names.Add(found ?? seg);
                path = Path.Combine(path, found ?? seg);
            }
            Directory.CreateDirectory(path);
            return new Folder { Name = string.Join("/", names), FullPath = path };
        }

        /// <summary>The last part of a client path (either separator); refused when nothing is left.</summary>
        private static string FileNameOf(string path)
        {
            string name = (path ?? string.Empty).Split('\\', '/').Last().Trim();
            if (name.Length == 0 || name == "." || name == ".." || name.IndexOf('\0') >= 0)
                throw Fault("Invalid file name \"" + path + "\".", true);
            return name;
        }

        private static string IncomingPath(AcUser user, Folder folder, string clientPath)
        {
            var segments = new List<string> { "incoming", user.Name.ToUpperInvariant() };
            segments.AddRange(folder.Name.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries));
            string dir = Path.Combine(new[] { ServerDir() }.Concat(segments).ToArray());
            Directory.CreateDirectory(dir);
            return Path.Combine(dir, FileNameOf(clientPath));
        }

        private static string FindFile(Folder folder, string fileName)
        {
            string name = FileNameOf(fileName);
            string exact = Path.Combine(folder.FullPath, name);
            if (File.Exists(exact))
                return exact;
            return Directory.GetFiles(folder.FullPath).FirstOrDefault(f => Path.GetFileName(f).Equals(name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Windows-like wildcard match (* and ?), without regard to case; empty, "*" and "*.*" match every file. Oldest first.</summary>
        private static string[] ListFiles(Folder folder, string pattern)
        {
            pattern = (pattern ?? string.Empty).Trim();
            Regex regex = null;
            if (pattern.Length > 0 && pattern != "*" && pattern != "*.*")
                regex = new Regex("^" + Regex.Escape(pattern).Replace(@"\*", ".*").Replace(@"\?", ".") + "$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            return new DirectoryInfo(folder.FullPath).GetFiles()
                .Where(f => regex == null || regex.IsMatch(f.Name))
                .OrderBy(f => f.LastWriteTimeUtc).ThenBy(f => f.Name, StringComparer.Ordinal)
                .Select(f => f.Name)
                .ToArray();
        }

        private static void Publish(string incoming, Folder folder, string newName)
        {
            string name = FileNameOf(newName);
            foreach (string existing in Directory.GetFiles(folder.FullPath).Where(f => Path.GetFileName(f).Equals(name, StringComparison.OrdinalIgnoreCase)))
                File.Delete(existing);
            File.Move(incoming, Path.Combine(folder.FullPath, name));
        }

        private static void Archive(string path, Folder folder)
        {
            var segments = new List<string> { "archive" };
            segments.AddRange(folder.Name.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries));
            string dir = Path.Combine(new[] { ServerDir() }.Concat(segments).ToArray());
            Directory.CreateDirectory(dir);
            string target = Path.Combine(dir, Path.GetFileName(path));
            if (File.Exists(target))
                target += "." + DateTime.Now.ToString("yyyyMMddHHmmssfff");
            File.Move(path, target);
        }

        private static byte[] ReadChunk(string path, long chunkSize, long index, out bool eof)
        {
            if (chunkSize <= 0 || index < 0)
                throw Fault("Invalid chunk size " + chunkSize + " or chunk number " + index + ".", true);
            using (var fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                long offset = index * chunkSize;
                if (offset >= fs.Length)
                {
                    eof = true;
                    return new byte[0];
                }
                var chunk = new byte[Math.Min(chunkSize, fs.Length - offset)];
                fs.Seek(offset, SeekOrigin.Begin);
                ReadFully(fs, chunk);
                eof = offset + chunk.Length >= fs.Length;
                return chunk;
            }
        }

        private static void ReadFully(Stream stream, byte[] buffer)
        {
            int done = 0;
            while (done < buffer.Length)
            {
                int n = stream.Read(buffer, done, buffer.Length - done);
                if (n <= 0)
                    throw new EndOfStreamException();
                done += n;
            }
        }

        private static string HashOfFile(string path)
        {
            using (var fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
                return Encryption.ComputeHash(fs);
        }

        private static void AppendLine(string fileName, string text)
        {
            File.AppendAllText(Path.Combine(ServerDir(), fileName), text + Environment.NewLine, new UTF8Encoding(false));
        }

        private static string Now()
        {
            return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
        }
    }
}
