/*
 * Tests a configured MSSQL connection as a Pellelix object. Design declares five named outputs.
 * Execute copies the configured settings into fields, passes them to ExecuteSQL.TestConnection,
 * and publishes the settings with the test result under the same five names. Settings must be
 * assigned before Execute runs, because SetSettings reads from it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Pellelix.QuickIntegrationKit;

namespace OISMSSQL
{
    [PellelixObject("Test MSSQL Connection", ShowFilters = false,
        Description = "Test the Configured Connection to the target MSSQL Server and Database.")]
    public class TestMSSQLConnection : IPellelixObject
    {
        // MSSQL Connection Object Settings
        MSSQLConnectionSettings settings;
        [PellelixConfiguration]
        public MSSQLConnectionSettings Settings
        {
            get { return this.settings; }
            set { this.settings = value; }
        }

        // Variables Assigned from the Settings object
        string sqlServer = "";
        string sqlDB = "";
        bool sqlTrustedConnection;
        string sqlUserID = "";
        string sqlPassword = "";

        // Variables assigned in the Methods within this packages
        string connectionTest = "";

        #region Methods Used by other packages in the OIS_MSSQL

        /// <summary>
        /// Reads this.settings without a null check, so Settings must already be set. Every cached
        /// field is overwritten on each call.
        /// </summary>
        public void SetSettings()
        {
            // Assign the MSSQLConnection Object Settings to veriables used in this object
            sqlServer = this.settings.SQLServerName;
            sqlDB = this.settings.SQLServerDatabase;
            sqlTrustedConnection = this.settings.SQLTrustedConnection;
            sqlUserID = this.settings.SQLUserID;
            sqlPassword = this.settings.SQLPassword;
        }

        #endregion

        // Designer Method
        public void Design(IPellelixDesigner designer)
        {
            #region Define Data Output Types 

            designer.AddOutput("SQL Server").AsString()
                        .WithDescription("Name SQL Server Connected to");

            designer.AddOutput("SQL Database").AsString()
                        .WithDescription("Name SQL Database Connected to");

            designer.AddOutput("Trusted Connection").AsString()
                        .WithDescription("True/False if Trusted Connection was used to Authenticate");

            designer.AddOutput("SQL User ID").AsString()
                        .WithDescription("SQL Server User ID if Trusted Connection was not used");

            designer.AddOutput("Connection Test Results")
                        .WithDescription("Results of the Connection Test");

            #endregion
        }

        // Execute Method
        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            // Reloads the fields on every run, so a configuration changed after an earlier run is
            // picked up.
            SetSettings();

            var output = new Dictionary<string, object>();

            var clsExecuteSQL = new ExecuteSQL();
            // The string returned by TestConnection is kept in connectionTest and published
            // unchanged as the test result.
            connectionTest = clsExecuteSQL.TestConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

            // These keys must match the output names declared in Design. Dictionary.Add throws on
            // a duplicate key, so each name is added once. The password is read from settings but
            // is never published.
            output.Add("SQL Server", sqlServer);
            output.Add("SQL Database", sqlDB);
            output.Add("Trusted Connection", sqlTrustedConnection);
            output.Add("SQL User ID", sqlUserID);
            output.Add("Connection Test Results", connectionTest);

            response.Publish(output);
        }
    }
}
