/*
 * Builds an ADO.NET connection string for SQL Server from the server, database and credentials,
 * choosing Windows integrated security or a SQL login by the trusted-connection flag;
 * ExecuteSQL.EstablishConnection calls it before every connection it opens.
 */
using System;


namespace OISMSSQL
{
    /// <summary>
    /// Builds MSSQL Connection String
    /// </summary>
    public class BuildConnectionString
    {
        public string buildConnection( string sqlServer, string sqlDB, bool sqlTrustedConnection, string sqlUserID, string sqlPassword)
        {
            try
            {
                string connect = "";
                string auth = "";

                if (sqlTrustedConnection == true) 
                {
                    auth = "Integrated Security=SSPI";
                }
                else
                {
                    auth = "User ID=" + sqlUserID + ";" + "Password=" + sqlPassword + ";" + "Trusted_Connection=False;";
                }

                // Example: server S and database D with a trusted connection give
                // "Server=S;Database=D;Integrated Security=SSPI", with no trailing semicolon; the
                // SQL-login branch ends with one.
                connect = "Server=" + sqlServer + ";" + "Database=" + sqlDB + ";" + auth;

                return connect;
            }
            catch
            {
                throw;
            }
        }
    }
}
