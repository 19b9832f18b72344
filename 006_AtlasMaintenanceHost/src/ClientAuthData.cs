/*
 * Identity sent with update requests. IP address and computer name are read from SystemInfo on
 * each get. The install id and the service executable's version are fetched on first use and then
 * cached.
 */
using System;
using System.IO;
using System.Reflection;
using CyveLor;

namespace AtlasMaintenanceHost
{
    public class ClientAuthData
    {
        private SystemInfo sysInfo;
        private string rootDir = string.Empty;

        public ClientAuthData()
        {
            sysInfo = new SystemInfo();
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
        private string acClientVersion;
        public string ACClientVersion
        {
            get
            {
                if (acClientVersion == null)
                {
                    // Reads the version metadata of AtlasConnectService.exe, found beside this
                    // assembly. A missing file makes this getter throw, and the cache stays null,
                    // so the next get tries again.
                    acClientVersion = AssemblyName.GetAssemblyName(rootDir + "\\AtlasConnectService.exe").Version.ToString();
                }
                return acClientVersion;
            }
        }
    }
}
