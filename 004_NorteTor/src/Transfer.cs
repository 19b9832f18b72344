/*
 * Wraps each remote operation of the file transfer service in one static method: push chunks, hash
 * checks, push and pull confirmation, listings, downloads, role and user queries, server version,
 * log upload and client system info. Each method creates a new FileTransfer client, sets its proxy
 * and URL from the shuttle configuration, makes one call with the configured credentials and
 * disposes the client. The static constructor sets process-wide TLS and certificate rules before
 * any of these calls run. A lazily created SystemInfo in the static sysInfo field is shared by
 * every method that needs the machine's IP address or computer name.
 */
using System;
using System.IO;
using System.Security.Authentication;
using CyveLor;
using System.Data;
using NorteTor.Config;
using NorteTor.AtlasConnect;
using AtlasConnectEncryption;
using System.Net;
using System.Net.Security;
using System.Text;
using System.Security.Cryptography.X509Certificates;
using FileMode = NorteTor.AtlasConnect.FileMode;
using TraceEventType = System.Diagnostics.TraceEventType;

namespace NorteTor
{
    public static class Transfer
    {
        /// <summary>
        /// Created on first use by WriteFileHashCheck, ConfirmPull or WriteClientSystemInfo and
        /// reused after that, so machine details are gathered once per process.
        /// </summary>
        public static SystemInfo sysInfo;

        /// <summary>
        /// Runs once, before the first use of any member of Transfer. Its settings apply to every
        /// ServicePointManager connection in the process, not only to this class.
        /// </summary>
        static Transfer()
        {
            // Allows TLS 1.0, 1.1 and 1.2 on outgoing connections.
            System.Net.ServicePointManager.SecurityProtocol = (SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12);
            // Accepts a server certificate only when the platform reported no SSL policy errors,
            // such as a name mismatch or a broken chain.
            ServicePointManager.ServerCertificateValidationCallback =
             (s, certificate, chain, sslPolicyErrors) => { return sslPolicyErrors == SslPolicyErrors.None; };
        }


        public static bool WriteFile(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, PushFileParams fileParams, byte[] pushFileChunk, FileMode pushFileMode, int count)
        {
            using (FileTransfer transfer = new FileTransfer())
            {

                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);

                transfer.Url = acShuttleConfig.URL;
                // Sends one chunk to the remote file named by the temporary path. Offset 0 and
                // FileChunkSize are passed as given, together with the chunk number. Returns true
                // whenever the call does not throw; failures surface as exceptions.
                transfer.WriteFile(fileParams.tempFilePathForEncDec, pushFileMode, pushFileChunk, 0, acShuttleConfig.FileChunkSize, acShuttleConfig.UserName, acShuttleConfig.Password, count, acShuttleConfig.RemotePushFolder, acShuttleConfig.ClientShuttleInstallId);
            }
            return true;

        }

        public static bool WriteFileHashCheck(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, PushFileParams fileParams, byte[] pushFileChunk, bool eos)
        {
            bool returnValue = false;
            // For a normal chunk the byte count is the full chunk size; only at end of segment
            // with a non-zero remainder does it become the tail length. For example, with
            // 1000-byte chunks and a remainder of 500, an end-of-segment check sends 500.
            int countForWrite = Convert.ToInt32(acShuttleConfig.FileChunkSize);
            if ((eos) && (fileParams.remainderChunk > 0))
            {
                countForWrite = fileParams.remainderChunk;
            }
            string installID = acShuttleConfig.ClientShuttleInstallId;

            // For servers where Is408AndAboveServer is false, the install ID carries extra fields
            // joined by ^: install ID, IP address, computer name, site ID and local time zone.
            if (!acShuttleConfig.Is408AndAboveServer)
            {
                if (sysInfo == null)
                {
                    sysInfo = new SystemInfo();
                }
                installID = acShuttleConfig.ClientShuttleInstallId + "^" + sysInfo.IPAddress + "^" + sysInfo.ComputerName + "^" + acShuttleConfig.SiteID + "^" + acServiceConfig.LocalTimeZone;
            }

            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                // The server receives the hash of this chunk's bytes, computed locally, and
                // returns whether it accepts it.
                returnValue = transfer.WriteFileHashCheck(fileParams.tempFilePathForEncDec, Encryption.ComputeHash(pushFileChunk), countForWrite, eos, acShuttleConfig.UserName, acShuttleConfig.Password, acShuttleConfig.RemotePushFolder, fileParams.renamedFileName, installID);
            }
            return returnValue;
        }

        public static bool ConfirmPush(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, PushFileParams fileParams, string fileHash, bool isInfiniteTimeOut)
        {
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                if (isInfiniteTimeOut)
                {
                    // Timeout.Infinite is -1, which removes the client's time limit for this call
                    // only, because the client is discarded afterwards.
                    transfer.Timeout = System.Threading.Timeout.Infinite;
                }
                return transfer.ConfirmPush(fileParams.tempFilePathForEncDec, fileHash, acShuttleConfig.UserName, acShuttleConfig.Password, acShuttleConfig.RemotePushFolder, fileParams.renamedFileName, acShuttleConfig.ClientShuttleInstallId);
            }
        }

        public static string[] DirectoryListing(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, ref bool isPowerUser)
        {
            string[] fileArray;
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                // isPowerUser is passed by reference into the remote call, so its value after
                // return is whatever that call leaves in it.
                fileArray = transfer.DirectoryListing(acShuttleConfig.UserName, acShuttleConfig.Password, acShuttleConfig.PullSearchPattern, acShuttleConfig.RemotePullFolder, ref isPowerUser, acShuttleConfig.ClientShuttleInstallId);
            }
            return fileArray;
        }

        public static DataSet OutboxDirectoryListing(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig)
        {
            DataSet fileList = null;
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                fileList = transfer.OutboxDirectoryListing(acShuttleConfig.UserName, acShuttleConfig.Password, string.Empty, acShuttleConfig.PullSearchPattern, acShuttleConfig.RemotePullFolder, acShuttleConfig.ClientShuttleInstallId);
            }
            return fileList;
        }

        public static bool GetFile(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, string fileName, int chunkLoopCount, ref byte[] chunkArray, ref long remoteFileSize)
        {
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                // chunkLoopCount is widened to long for the service. chunkArray and remoteFileSize
                // are passed by reference and carry back what the call stores in them.
                return transfer.GetFile(fileName, acShuttleConfig.FileChunkSize, acShuttleConfig.UserName, acShuttleConfig.Password, Convert.ToInt64(chunkLoopCount), ref chunkArray, ref remoteFileSize, acShuttleConfig.RemotePullFolder, acShuttleConfig.ClientShuttleInstallId);
            }
        }

        public static bool GetFileHashCheckWithoutArchive(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, PullFileParams fileParams, int chunkLoopCount, string chunkHash)
        {
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                // Sends the chunk number and the caller's chunk hash to the server and returns the
                // server's accept or reject answer.
                return transfer.GetFileHashCheckWithoutArchive(fileParams.fileName, acShuttleConfig.FileChunkSize, acShuttleConfig.UserName, acShuttleConfig.Password, Convert.ToInt64(chunkLoopCount), chunkHash, acShuttleConfig.RemotePullFolder, acShuttleConfig.ClientShuttleInstallId);
            }
        }

        public static bool ConfirmPull(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, PullFileParams fileParams, string fileHash, bool isInfiniteTimeOut)
        {
            string installID = acShuttleConfig.ClientShuttleInstallId;

            // Uses the same legacy ^-joined install ID as WriteFileHashCheck; ConfirmPush always
            // sends the plain ID.
            if (!acShuttleConfig.Is408AndAboveServer)
            {
                if (sysInfo == null)
                {
                    sysInfo = new SystemInfo();
                }
                installID = acShuttleConfig.ClientShuttleInstallId + "^" + sysInfo.IPAddress + "^" + sysInfo.ComputerName + "^" + acShuttleConfig.SiteID + "^" + acServiceConfig.LocalTimeZone;
            }

            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                if (isInfiniteTimeOut)
                {
                    transfer.Timeout = System.Threading.Timeout.Infinite;
                }
                return transfer.ConfirmPull(fileParams.fileName, fileHash, acShuttleConfig.UserName, acShuttleConfig.Password, acShuttleConfig.RemotePullFolder, installID);
            }
        }

        /// <summary>
        /// Tries the role query up to PushHoldDownLoop + 1 times, because the loop bound is
        /// inclusive. With PushHoldDownLoop 2, the first two failures are logged and followed by a
        /// LoopWaitTime sleep, and a third failure is rethrown. A negative PushHoldDownLoop skips
        /// the loop and returns false without calling the server.
        /// </summary>
        public static bool IsPowerUser(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, LogShuttleParams acShuttleParams)
        {
            bool returnValue = false;
            for (int i = 0; i <= acShuttleConfig.PushHoldDownLoop; i++)
            {
                try
                {
                    using (FileTransfer transfer = new FileTransfer())
                    {
                        transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                        transfer.Url = acShuttleConfig.URL;
                        returnValue = transfer.Getrole(acShuttleConfig.UserName, acShuttleConfig.Password, acShuttleConfig.ClientShuttleInstallId);
                        // Leaving the loop from inside the using block still disposes the client
                        // before execution continues after the loop.
                        break;
                    }
                }
                catch (System.Exception ex)
                {
                    // Only the last attempt rethrows, with the original stack; earlier failures
                    // are logged with event code 9005 and retried after a sleep.
                    if (i == acShuttleConfig.PushHoldDownLoop)
                    {
                        throw;
                    }
                    else
                    {
                        LogLocalParams acLocalParams = new LogLocalParams(string.Empty, ex, Utils.LogTypes.Normal, Utils.FileTransferMode.Temp, string.Empty, string.Empty, string.Empty, 0, Utils.Event_Code._9005_GET_AC_USER_ROLE, Utils.Severity_Level._20_AC_SERVICE);
                        Utils.WriteToALog(acLocalParams, acShuttleParams, 2000);
                        System.Threading.Thread.Sleep(acServiceConfig.LoopWaitTime);
                    }
                }
            }
            return returnValue;
        }

        public static DataSet GetUsers(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig)
        {
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                return transfer.ParseUserFile(acShuttleConfig.UserName, acShuttleConfig.Password, acShuttleConfig.ClientShuttleInstallId);
            }
        }

        public static string GetServerVersion(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14011401, "Enter: Transfer.GetServerVersion");
            string serverVersionStr;
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                serverVersionStr = transfer.GetVersion(acShuttleConfig.UserName, acShuttleConfig.Password, acShuttleConfig.ClientShuttleInstallId);
                if (string.IsNullOrEmpty(serverVersionStr))
                {
                    serverVersionStr = "4.0.0.2";
                }
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14011404, "Exit: Transfer.GetServerVersion");
            return serverVersionStr;
        }

        public static bool WritetoAlog(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig, string[] xmlLogFiles)
        {
            StringBuilder combinedXML = new StringBuilder();

            // Empty paths are skipped. Each file's full text is followed by a <LogBreak/> line, so
            // all files go to the server in one message and the server can split it again.
            foreach (string logFile in xmlLogFiles)
            {
                if (logFile.Length > 0)
                {
                    combinedXML.AppendLine(File.ReadAllText(logFile));
                    combinedXML.AppendLine("<LogBreak/>");
                }
            }
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                // The combined text is sent as a single Information entry under this shuttle's
                // section name, and the method returns true once the call completes.
                transfer.WriteToEventLog(acShuttleConfig.UserName, acShuttleConfig.Password, string.Empty, combinedXML.ToString(), System.Diagnostics.EventLogEntryType.Information, acShuttleConfig.SectionName);
            }
            return true;
        }

        /// <summary>
        /// Takes the concrete ServiceConfig and ShuttleConfig types instead of the interfaces the
        /// other methods use. Collects the machine and shuttle details into a one-row DataSet and
        /// sends it to the server.
        /// </summary>
        public static bool WriteClientSystemInfo(ServiceConfig acServiceConfig, ShuttleConfig acShuttleConfig, bool isInstallIdRestricted)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14011301, "Enter: Transfer.WriteClientSystemInfo");
            DataSet writeSysData = new DataSet();
            DataTable writeSysTable = new DataTable();
            // Reads ClientInstallId, not ClientShuttleInstallId as the other calls do.
            string installId = acShuttleConfig.ClientInstallId;
            string password = acShuttleConfig.Password;

            if (sysInfo == null)
            {
                sysInfo = new SystemInfo();
            }

            // In restricted mode, an ID of 30 or more characters is cut to its first 30 and the
            // password is sent empty; a 36-character ID becomes its first 30 characters. A shorter
            // ID is sent whole, with the password, even in restricted mode.
            if ((isInstallIdRestricted) && (acShuttleConfig.ClientInstallId.Length >= 30))
            {
                installId = acShuttleConfig.ClientInstallId.Substring(0, 30);
                password = string.Empty;
            }

            // Twenty text columns are added. The row assignments below index them by name, so a
            // column rename must be made in both places or the row assignment throws.
            writeSysTable.Columns.Add("IPAddress");
            writeSysTable.Columns.Add("ComputerName");
            writeSysTable.Columns.Add("Manufacturer");
            writeSysTable.Columns.Add("Model");
            writeSysTable.Columns.Add("OSName");
            writeSysTable.Columns.Add("OSVersion");
            writeSysTable.Columns.Add("SystemType");
            writeSysTable.Columns.Add("Processor");
            writeSysTable.Columns.Add("WindowsDirectory");
            writeSysTable.Columns.Add("TotalPhysicalMemory");
            writeSysTable.Columns.Add("TotalInstalledMemory");
            writeSysTable.Columns.Add("InstallId");
            writeSysTable.Columns.Add("UserName");
            writeSysTable.Columns.Add("Password");
            writeSysTable.Columns.Add("Shuttle");
            writeSysTable.Columns.Add("SiteID");
            writeSysTable.Columns.Add("ClientVersion");
            writeSysTable.Columns.Add("ClientPushInterval");
            writeSysTable.Columns.Add("ClientPullInterval");
            writeSysTable.Columns.Add("TimeZone");

            DataRow writeSysRow = writeSysTable.NewRow();
            writeSysRow["IPAddress"] = sysInfo.IPAddress;
            writeSysRow["ComputerName"] = sysInfo.ComputerName;
            writeSysRow["Manufacturer"] = sysInfo.Manufacturer;
            writeSysRow["Model"] = sysInfo.Model;
            writeSysRow["OSName"] = sysInfo.OsName;
            writeSysRow["OSVersion"] = sysInfo.OSVersion;
            writeSysRow["SystemType"] = sysInfo.SystemType;
            writeSysRow["Processor"] = sysInfo.Processor;
            writeSysRow["WindowsDirectory"] = sysInfo.WindowsDirectory;
            writeSysRow["TotalPhysicalMemory"] = sysInfo.TotalPhysicalMemory;
            writeSysRow["TotalInstalledMemory"] = sysInfo.TotalInstalledMemory;
            writeSysRow["InstallId"] = installId;
            writeSysRow["UserName"] = acShuttleConfig.UserName;
            writeSysRow["Password"] = password;
            writeSysRow["Shuttle"] = acShuttleConfig.SectionName;
            writeSysRow["SiteID"] = acShuttleConfig.SiteID;
            writeSysRow["ClientVersion"] = acServiceConfig.ACClientVersion;
            writeSysRow["ClientPushInterval"] = acShuttleConfig.IntervalPush;
            writeSysRow["ClientPullInterval"] = acShuttleConfig.IntervalPull;
            writeSysRow["TimeZone"] = acServiceConfig.LocalTimeZone;
            writeSysTable.Rows.Add(writeSysRow);
            writeSysData.Tables.Add(writeSysTable);
            // The trace line leaves out the password and shows ClientShuttleInstallId, which can
            // differ from the installId actually placed in the row.
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14011303, "Data writing into the server:: IPAddress:" + sysInfo.IPAddress + ";ComputerName:" + sysInfo.ComputerName + ";Manufacturer:" + sysInfo.Manufacturer + ";Model:" + sysInfo.Model + ";OSName:" + sysInfo.OsName + ";OSVersion:" + sysInfo.OSVersion + ";SystemType:" + sysInfo.SystemType + ";Processor:" + sysInfo.Processor + ";WindowsDirectory:" + sysInfo.WindowsDirectory + ";TotalPhysicalMemory:" + sysInfo.TotalPhysicalMemory + ";TotalInstalledMemory:" + sysInfo.TotalInstalledMemory + ";UserName:" + acShuttleConfig.UserName + ";ShuttleInstallID:" + acShuttleConfig.ClientShuttleInstallId);
            using (FileTransfer transfer = new FileTransfer())
            {
                transfer.Proxy = Helper.GetProxy(acServiceConfig, acShuttleConfig);
                transfer.Url = acShuttleConfig.URL;
                transfer.WriteACClientComputerInfo(writeSysData);
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14011305, "Exit: Transfer.WriteClientSystemInfo");
            return true;
        }
    }
}
