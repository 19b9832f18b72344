/*
 * Snapshot of this machine and its client install; TaskClientUpdate creates a new one for each
 * send attempt. OS and network values come from SystemInfo on every get. The install id, .NET
 * version, UTC offset, two assembly versions and the connected site list are computed on first
 * read and kept for the life of the instance. All paths resolve against the executing assembly's
 * directory, so the service executable, its .config file and AtlasMaintenanceHost.dll must sit
 * beside it. ClientConfigurationFile is not cached and reads the whole file on every get.
 */
using NorteTor.Config;
using CyveLor;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace AtlasMaintenanceHost
{
    public class ClientSystemInfoData
    {
        private SystemInfo sysInfo;
        private IServiceConfig serviceConfig;
        private string rootDir = string.Empty;

        public ClientSystemInfoData()
        {
            sysInfo = new SystemInfo();
            serviceConfig = new ServiceConfig();
            rootDir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }

        public string IPAddress
        {
            get
            {
                return Convert.ToString(sysInfo.IPAddress);
            }
        }
        public string ComputerName
        {
            get
            {
                return Convert.ToString(sysInfo.ComputerName);
            }
        }
        public string OSName
        {
            get
            {
                return Convert.ToString(sysInfo.OsName);
            }
        }
        public string OSVersion
        {
            get
            {
                return Convert.ToString(sysInfo.OSVersion);
            }
        }
        public string SystemType
        {
            get
            {
                return Convert.ToString(sysInfo.SystemType);
            }
        }
        private string clientInstallId;
        public string ClientInstallId
        {
            get
            {
                if (clientInstallId == null)
                {
                    clientInstallId = Utils.DriveSerial();
                }
                return clientInstallId;
            }
        }
        private string microsoftDotNetVersion;
        public string MicrosoftDotNetVersion
        {
            get
            {
                if (microsoftDotNetVersion == null)
                {
                    microsoftDotNetVersion = Utils.GetInstalledDotNetVersion();
                }
                return microsoftDotNetVersion;
            }
        }
        private string timeZone;
        public string TimeZone
        {
            get
            {
                if (timeZone == null)
                {
                    // Holds the offset in effect at first read, so daylight saving is included. It
                    // is TimeSpan text, not a zone name, e.g. "-05:00:00" for five hours behind
                    // UTC.
                    timeZone = System.TimeZone.CurrentTimeZone.GetUtcOffset(System.DateTime.Now).ToString();
                }
                return timeZone;
            }
        }
        private string acClientVersion;
        public string ACClientVersion
        {
            get
            {
                if (acClientVersion == null)
                {
                    acClientVersion = AssemblyName.GetAssemblyName(rootDir + "\\AtlasConnectService.exe").Version.ToString();
                }
                return acClientVersion;
            }
        }
        private string acUpdateClientVersion;
        public string ACUpdateClientVersion
        {
            get
            {
                if (acUpdateClientVersion == null)
                {
                    // Unlike the service version above, this uses Assembly.LoadFile, so reading
                    // the version loads that DLL into the current domain.
                    acUpdateClientVersion = Assembly.LoadFile(rootDir + "\\AtlasMaintenanceHost.dll").GetName().Version.ToString();
                }
                return acUpdateClientVersion;
            }
        }
        private string clientConnectedSites;
        public string ClientConnectedSites
        {
            get
            {
                if (clientConnectedSites == null)
                {
                    // With no Shuttles setting the getter returns empty without caching, so every
                    // later read checks the setting again.
                    if (serviceConfig.Shuttles == null)
                    {
                        return string.Empty;
                    }
                    else
                    {
                        var shuttleURLList = new List<string>();
                        // Each name in the comma-separated Shuttles setting is looked up as a
                        // child element of configuration in the service's .config file.
                        var xDoc = XDocument.Load(rootDir + @"\AtlasConnectService.exe.config");
                        foreach (var shuttle in serviceConfig.Shuttles.Split(Convert.ToChar(",")))
                        {
                            if (!string.IsNullOrWhiteSpace(shuttle))
                            {
                                // First throws when a named element has no add entry with key URL,
                                // so one bad name fails the whole getter. The /filetransfer.asmx
                                // suffix is stripped from the value. Example: Shuttles " A,,B"
                                // reads elements A and B and skips the empty piece.
                                shuttleURLList.Add((from c in xDoc.Elements("configuration").Elements(shuttle.Trim()).Elements("add")
                                                    where c.Attribute("key").Value == "URL"
                                                    select c.Attribute("value").Value.Replace("/filetransfer.asmx", "").Trim()).First());
                            }
                        }
                        xDoc = null;
                        // Duplicate site URLs collapse to one entry before they are joined with
                        // plain commas.
                        clientConnectedSites = string.Join(",",shuttleURLList.Distinct().ToArray());
                    }
                }
                return clientConnectedSites;
            }
        }

        public byte[] ClientConfigurationFile
        {
            get
            {
                var filePath = rootDir + @"\AtlasConnectService.exe.config";
                byte[] fileAsBytes = null;

                // A missing or zero-length file throws instead of returning null, so a sender gets
                // an exception rather than an empty payload.
                if (!File.Exists(filePath))
                {
                    throw new Exception(filePath + " file does not exist on the install directory.");
                }
                else
                {
                    using (FileStream fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read))
                    {
                        if (fileStream.Length == 0)
                        {
                            throw new Exception("Invalid config file. 0 KB file found.");
                        }
                        else
                        {
                            fileAsBytes = new byte[fileStream.Length];
                            // Convert.ToInt32 throws for a file longer than int.MaxValue bytes.
                            fileStream.Read(fileAsBytes, 0, Convert.ToInt32(fileStream.Length));
                        }
                    }
                }
                return fileAsBytes;
            }
        }
    }
}
