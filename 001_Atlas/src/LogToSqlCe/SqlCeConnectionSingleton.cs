/*
 * Shares one open SQL Server Compact connection through a lazily created instance. The instance is
 * assigned only after Open succeeds, so a failed call leaves it null and the next call builds a
 * fresh connection.
 */
using System.Data.SqlServerCe;
using System.Data.SqlClient;

namespace Atlas.LogToSqlCe
{
    class SqlCeConnectionSingleton
    {
        private static SqlCeConnectionSingleton instance;
        private static SqlCeConnection con = null;

        public SqlCeConnection OpenConnection
        {
            get
            {
                // Hands out the shared connection itself, so closing or disposing it affects every
                // caller.
                return con;
            }
        }

        private SqlCeConnectionSingleton() { }

        /// <summary>
        /// Calls create and open the connection until one opens it; later calls ignore
        /// connectionString and return the same shared instance and connection.
        /// </summary>
        public static SqlCeConnectionSingleton GetInstance(string connectionString)
        {
            int retry = 0;
            if (instance == null)
            {
                try
                {
                    con = new SqlCeConnection(connectionString);

                    do
                    {
                        try
                        {
                            con.Open();
                            break;
                        }
                        catch
                        {
                            // Up to six Open attempts, with 2-second pauses (about 10 seconds in
                            // all), before the last error is rethrown.
                            if (retry == 5) throw;
                            System.Threading.Thread.Sleep(2000);
                            retry++;
                        }
                    } while (retry <= 5);
                    instance = new SqlCeConnectionSingleton();
                }
                catch
                {
                    throw;
                }
            }

            return instance;
        }
    }
}
