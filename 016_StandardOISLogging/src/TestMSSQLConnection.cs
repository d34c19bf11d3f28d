/*
 * Exposes a connection check as an integration object. Execute loads the configured server,
 * database and credentials and asks ExecuteSQL.TestConnection to open and close a connection. It
 * then publishes the resulting message under the single output that Design declares.
 */
using System;
using System.Collections.Generic;
using Pellelix.QuickIntegrationKit;


using System.Data.SqlClient;

namespace StandardOISLogging
{
    [PellelixObject("Test MSSQL Connection", ShowFilters = false,
         Description = "Test the Configured Connection to the target MSSQL Server and Database.")]
    public class TestMSSQLConnection : IPellelixObject
    {
        private StandardOISLoggingSettings settings;

        [PellelixConfiguration]
        [PellelixOutput]
        public StandardOISLoggingSettings Settings
        {
            get { return settings; }
            set { settings = value; }
        }

        //SQL Variables
        bool sqlTrustedConnection;
        /// <summary>
        /// connectionTest holds the message returned by the most recent test.
        /// </summary>
        String sqlServer = "", sqlDB = "", sqlUserID = "", sqlPassword = "", connectionTest = "";

        public void SetSettings()
        {
            sqlServer = settings.SQLServerName;
            sqlDB = settings.SQLServerDatabase;
            sqlTrustedConnection = settings.SQLTrustedConnection;
            sqlUserID = settings.SQLUserID;
            sqlPassword = settings.SQLPassword;
        }

        public void Design(IPellelixDesigner designer)
        {
            //Output to Ascii
            designer.AddOutput("Connection Test Results").WithDescription("Results of the Connection Test");
        }

        /// <summary>
        /// There is no catch here, so a failed open reaches the caller as the exception from
        /// SqlConnection.Open rather than as the "SQL Connection Failed" text.
        /// </summary>
        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            // Settings must already be assigned, because SetSettings reads every value from it.
            SetSettings();

            Dictionary<String, Object> resultsOIS = new Dictionary<String, Object>();

            //Establish SQL Connection
            ExecuteSQL sql = new ExecuteSQL();

            //Check if Connection is Established
            connectionTest = sql.TestConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

            //Return an Output Object
            resultsOIS.Add("Connection Test Results", connectionTest);

            //Dictionary Results Outputs
            response.Publish(resultsOIS);
        }
    }
}
