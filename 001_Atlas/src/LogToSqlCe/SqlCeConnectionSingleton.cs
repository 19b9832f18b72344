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
                return con;
            }
        }

        private SqlCeConnectionSingleton() { }

        /// <summary>
        /// Only the first call creates and opens the connection; later calls ignore
        /// connectionString and return the same shared instance and connection.
        /// </summary>
        public static SqlCeConnectionSingleton GetInstance(string connectionString)
        {
            int retry = 0;
            if (instance == null)
            {
                try
                {
                    instance = new SqlCeConnectionSingleton();
                    con = new SqlCeConnection(connectionString);

                    // Makes up to six open attempts, two seconds apart (about ten seconds of
                    // waiting), then rethrows the last error.
                    do
                    {
                        try
                        {
                            con.Open();
                            break;
                        }
                        catch
                        {
                            if (retry == 5) throw;
                            System.Threading.Thread.Sleep(2000);
                            retry++;
                        }
                    } while (retry <= 5);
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
