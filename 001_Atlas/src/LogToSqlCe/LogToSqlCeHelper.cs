/*
 * Builds a SQL Server Compact connection string from a caller's folder plus the database name and
 * password reread from ConfigValues, and keeps both values in the properties.
 */
using System;
using System.IO;
using Atlas.Common;

namespace Atlas.LogToSqlCe
{
    internal abstract class LogToSqlCeHelper : Helper
    {
        public string SqlCeDbName { get; set; }
        private string SqlCeDbPassword { get; set; }

        public string GetConnectionString(string dbDirectory)
        {
            try
            {
                this.SqlCeDbName = Atlas.Common.ConfigValues.SqlCeDbName;
                this.SqlCeDbPassword = Atlas.Common.ConfigValues.SqlCeDbPwd;

                // Joined with a single backslash, so a folder that already ends in one produces a
                // doubled separator.
                string dataSourceString = dbDirectory + "\\" + this.SqlCeDbName;

                return "Data Source=" + dataSourceString +
                    "; Password=" + this.SqlCeDbPassword +
                    "; Max Database Size = 4000; Temp File Max Size=512; Max Buffer Size = 4096; Default Lock Timeout = 10000";
            }
            catch
            {
                throw;
            }
        }

    }
}
