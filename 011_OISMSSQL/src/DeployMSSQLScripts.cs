/*
 * Pellelix object that runs up to a configured number of SQL script files against the configured
 * server and database. Design and Execute both call SetSettings first, which copies the connection
 * values and slot count into fields and sets a padding width. Both methods build their input and
 * output names from the same zero-padded slot numbers, so the names Execute reads match the ones
 * Design registered. Execute counts the filled slots, then reads each filled slot's file and
 * passes its text to ExecuteSQL.ExecuteSQLScript. It gathers each slot's name, path, text and
 * result under that slot's keys and publishes them in one call with the connection details.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Pellelix.QuickIntegrationKit;
using System.IO;

namespace OISMSSQL
{
    #region Deploy MSSQL Scripts
    /// <summary>
    /// Pellelix QuickIntegartionKit Object used to Deploy Scripts to MSSQL Pellelix Database
    /// </summary>
    [PellelixObject("Deploy MSSQL Scripts", ShowFilters = false, Description = "Deploy Scripts to the Configured target MSSQL Server and Database.")]
    public class DeployMSSQLScripts : IPellelixObject
    {
        #region Variable Declaration
        /// <summary>
        /// Assigned through the Settings property; SetSettings reads from it, so it must be set
        /// before Design or Execute runs.
        /// </summary>
        private MSSQLConnectionSettings settings;
        private string sqlServer = "";
        private string sqlDB = "";
        private bool sqlTrustedConnection;
        private string sqlUserID = "";
        private string sqlPassword = "";
        /// <summary>
        /// Number of script slots, taken from SQLScriptCount (input default 10).
        /// </summary>
        private int scriptCount;
        /// <summary>
        /// Number of the first slot, the only slot Design marks as required.
        /// </summary>
        private int startCount = 1;
        /// <summary>
        /// Width that every slot number is zero-padded to in input and output names; set by
        /// SetSettings.
        /// </summary>
        private int padValue;
        #endregion

        #region Properties
        /// <summary>
        /// General Pellelix Object Settings
        /// </summary>
        [PellelixConfiguration] //Defines that the object will have configuration settings
        public MSSQLConnectionSettings Settings
        {
            get { return settings; }
            set { settings = value; }
        }
        #endregion
        #region Set Object Settings
        /// <summary>
        /// Set Object Settings, Set MSSQL Connection String, etc.
        /// </summary>
        public void SetSettings()
        {
            sqlServer = settings.SQLServerName;
            sqlDB = settings.SQLServerDatabase;
            sqlTrustedConnection = settings.SQLTrustedConnection;
            sqlUserID = settings.SQLUserID;
            sqlPassword = settings.SQLPassword;
            scriptCount = settings.SQLScriptCount;
            // Width is the digit count of scriptCount, raised to at least two: a count of 5 gives
            // "01".."05", 10 gives "01".."10", and 120 gives "001".."120".
            padValue = scriptCount.ToString().Length;
            if (padValue == 1)
            {
                padValue = padValue + 1;
            }
        }
        #endregion
        #region Design Object
        /// <summary>
        /// Design the Pellelix Object - Create Inputs and Outputs
        /// </summary>
        /// <param name="designer"></param>
        public void Design(IPellelixDesigner designer)
        {
            // Refreshes the count and padding from the current settings before any names are
            // built.
            SetSettings();

            // Slot 1 is added on its own because it is required; the loop below starts at 2 and
            // marks the rest optional.
            string paddedIndex = startCount.ToString().PadLeft(padValue, '0');
            designer.AddInput("SQL Script " + paddedIndex).WithFileBrowser();
            // If scriptCount is 0 or less this loop adds nothing and only slot 1 exists, while
            // Execute's loops then read no slot at all.
            for (int i = 2; i <= scriptCount; i++)
            {
                string y = i.ToString().PadLeft(padValue, '0');
                designer.AddInput("SQL Script " + y).WithFileBrowser().NotRequired();
            }

            designer.AddOutput("SQL Server").AsString().WithDescription("Name of the SQL Server Script was Deployed on");
            designer.AddOutput("SQL Database").AsString().WithDescription("Name of the SQL Database Script was Deployed on");
            designer.AddOutput("Trusted Connection").AsString().WithDescription("True/False if Trusted Connection was used to Authenticate");
            designer.AddOutput("SQL User ID").AsString().WithDescription("SQL Server User ID if Trusted Connection was not used");
            // Filled from validScriptCount in Execute, which counts only non-empty slots.
            designer.AddOutput("SQL Script Count").AsNumber().WithDescription("Number of Scripts Executed");

            // Every slot gets its five outputs at design time, but Execute adds values only for
            // slots that were filled.
            for (int i = 1; i <= scriptCount; i++)
            {
                string x = i.ToString().PadLeft(padValue, '0');
                designer.AddOutput("SQL Script " + x + " Name").AsString().WithDescription("Name of SQL Script " + x + " Deployed");
                designer.AddOutput("SQL Script " + x + " Path").AsString().WithDescription("Path of SQL Script " + x + " Deployed");
                designer.AddOutput("SQL Script " + x + " Name and Path").AsString().WithDescription("Name and Path of SQL Script " + x + " Deployed");
                designer.AddOutput("SQL Script " + x + " Text").AsString().WithDescription("Text of SQL Script " + x + " Deployed");
                designer.AddOutput("SQL Script " + x + " Results").AsString().WithDescription("Results for SQL Script " + x + " Deployed");
            }
        }
        #endregion
        #region Execute Object
        /// <summary>
        /// Execute the Pellelix Object - Perform Action(s)
        /// </summary>
        /// <param name="request"></param>
        /// <param name="response"></param>
        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            // Execute must pad names exactly as Design did, so it recomputes count and width from
            // the same settings.
            SetSettings();

            Dictionary<string, object> output = new Dictionary<string, object>();

            string sqlScriptName = "";
            string sqlScriptPath = "";
            string sqlScriptPathName = "";
            string sqlScriptText = "";
            string sqlResults = "";

            string invar = "";
            string inscriptchk = "";
            string scriptno = "";
            string scriptInputName = "";

            int validScriptCount = 0;

            // First pass only counts non-empty slot inputs; each name "SQL Script NN" has to exist
            // in request.Inputs, which holds as long as Design built it with the same count.
            for (int i = 1; i <= scriptCount; i++)
            {
                inscriptchk = i.ToString().PadLeft(padValue, '0');
                invar = request.Inputs["SQL Script " + inscriptchk].AsString();
                if (invar.Length > 0)
                {
                    validScriptCount = validScriptCount + 1;
                }
            }

            // Runs the filled slots in order, skipping empty ones. Scripts run one after another on
            // separate connections, so an earlier script's changes persist when a later one fails.
            for (int i = 1; i <= scriptCount; i++)
            {
                // Same padding as Design, so slot 3 with width 2 reads input "SQL Script 03".
                scriptno = i.ToString().PadLeft(padValue, '0');
                scriptInputName = "SQL Script " + scriptno;
                if (request.Inputs[scriptInputName].AsString().Length == 0)
                {
                    continue;
                }
                // An invalid path makes FileInfo throw ArgumentException.
                System.IO.FileInfo sqlScriptFile = new System.IO.FileInfo(request.Inputs[scriptInputName].AsString());
                sqlScriptName = sqlScriptFile.Name;
                // Example: a file at C:\s\a.sql gives name "a.sql", path "C:\s\" and full name
                // "C:\s\a.sql".
                sqlScriptPath = sqlScriptFile.DirectoryName.ToString() + "\\";
                sqlScriptPathName = sqlScriptFile.FullName;
                // The whole file goes to the server as one command text.
                sqlScriptText = sqlScriptFile.OpenText().ReadToEnd();
                // ExecuteSQL keeps its connection in instance fields, so each script gets its own
                // instance.
                ExecuteSQL es = new ExecuteSQL();
                // Returns text such as "Script Execution Complete :: Rows Affected: 3"; any SQL
                // error is rethrown and ends Execute before anything is published.
                sqlResults = es.ExecuteSQLScript(sqlScriptText, sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                // Keys carry the slot number, so the same key is never added twice; Dictionary.Add
                // would throw on a duplicate.
                output.Add("SQL Script " + scriptno + " Name", sqlScriptName);
                output.Add("SQL Script " + scriptno + " Path", sqlScriptPath);
                output.Add("SQL Script " + scriptno + " Name and Path", sqlScriptPathName);
                output.Add("SQL Script " + scriptno + " Text", sqlScriptText);
                output.Add("SQL Script " + scriptno + " Results", sqlResults);
            }

            // Summary values are added after all scripts have run, so they are published only if
            // every script succeeded.
            output.Add("SQL Server", sqlServer);
            output.Add("SQL Database", sqlDB);
            output.Add("Trusted Connection", sqlTrustedConnection);
            output.Add("SQL User ID", sqlUserID);
            // Counts filled slots from the first pass, not scripts that returned results.
            output.Add("SQL Script Count", validScriptCount);

            // Per-slot keys exist only for filled slots; outputs declared for empty slots get no
            // value.
            response.Publish(output);
        }
        #endregion
    }
    #endregion
}
