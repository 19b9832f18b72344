/*
 * Status report sent to the server after an update attempt or a cancellation. The machine identity
 * is read live from SystemInfo and Utils.DriveSerial on every get. TaskClientUpdate sets the
 * outcome, the canceller and the log text before sending.
 */
using System;
using CyveLor;

namespace AtlasMaintenanceHost
{
    public class AutoUpdateStatusData
    {
        /// <summary>
        /// The defaults mean a report that is never filled in counts as not successful, with no
        /// canceller and an empty log.
        /// </summary>
        private bool m_updateStatus = false;
        private SystemInfo sysInfo = new SystemInfo();
        private string m_cancelledBy = string.Empty;
        private string m_updatelog = string.Empty;

        public string IPAddress
        {
            get
            {
                return Convert.ToString(sysInfo.IPAddress);
            }
        }
        public string ClientInstallId
        {
            get
            {
                return Utils.DriveSerial();
            }
        }
        public string ComputerName
        {
            get
            {
                return Convert.ToString(sysInfo.ComputerName);
            }
        }
        public string CancelledBy
        {
            set
            {
                // Trim throws on null, so the callers shown pass string.Empty for a finished
                // update log or "System" for a cancellation.
                m_cancelledBy = value.Trim();
            }
            get
            {
                return m_cancelledBy;
            }
        }
        public bool ClientUpdateStatus
        {
            set
            {
                m_updateStatus = value;
            }
            get
            {
                return m_updateStatus;
            }
        }
        public string UpdateLog
        {
            set
            {
                m_updatelog = value;
            }
            get
            {
                return m_updatelog;
            }
        }
    }
}
