using System.ServiceProcess;
using System.Threading;
using AtlasMaintenanceHost;
using NorteTor.Config;

namespace ACUpdateService
{
    /// <summary>
    /// The Windows service ACUpdateService: hosts MaintenanceHost, the client's auto-update and
    /// housekeeping tasks.
    /// </summary>
    public class ACUpdateService : ServiceBase
    {
        private MaintenanceHost maintenanceHost;

        public static void Main()
        {
            ServiceBase.Run(new ACUpdateService());
        }

        public ACUpdateService()
        {
            ServiceName = new ServiceConfig().ACUpdateServiceName;
        }

        /// <summary>StartService blocks (30 s and more), so it runs on a thread of its own.</summary>
        protected override void OnStart(string[] args)
        {
            maintenanceHost = new MaintenanceHost();
            new Thread(maintenanceHost.StartService) { IsBackground = true }.Start();
        }

        protected override void OnStop()
        {
            maintenanceHost.StopService();
        }
    }
}
