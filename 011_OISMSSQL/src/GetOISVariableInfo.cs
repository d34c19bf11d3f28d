/*
 * Pellelix object that reads one variable's details from the Pellelix database. Design runs stored
 * procedure ID 1 through the shared ExecuteSQL instance and offers the returned rows, each a
 * semicolon-delimited entry, in a list browser. Execute takes the chosen entry, pulls the GUID
 * from its third field and runs ID 3 with exec type 1 to fetch the variable's name, path, GUID and
 * value. It splits that result into separate outputs and publishes them with the connection
 * details. SetSettings must run first in both methods so the connection values are loaded.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Pellelix.QuickIntegrationKit;

namespace OISMSSQL
{
    #region Get OIS Variable Info
    /// <summary>
    /// Pellelix QuickIntegartionKit Object used to Get OIS Variable Info from MSSQL Pellelix Database
    /// </summary>
    [PellelixObject("Get OIS Variable Info", ShowFilters = false, Description = "Get OIS Specific Variable Information from the configured target Pellelix MSSQL Server and Database.")]
    public class GetOISVariableInfo : IPellelixObject
    {
        #region Variable Declaration
        private MSSQLConnectionSettings settings;
        private string sqlServer = "";
        private string sqlDB = "";
        private bool sqlTrustedConnection;
        private string sqlUserID = "";
        private string sqlPassword = "";
        /// <summary>
        /// Semicolon-delimited entries returned by procedure ID 1 in Design; the third field of
        /// each entry is the GUID that Execute reads.
        /// </summary>
        private List<string> variableChooser = new List<string>();
        private List<string> queryResults = new List<string>();
        #endregion

        /// <summary>
        /// One ExecuteSQL shared by Design and Execute; each call replaces its connection and
        /// command-text fields.
        /// </summary>
        ExecuteSQL es = new ExecuteSQL();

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
        }
        #endregion
        #region Design Object
        /// <summary>
        /// Design the Pellelix Object - Create Inputs and Outputs
        /// </summary>
        /// <param name="designer"></param>
        public void Design(IPellelixDesigner designer)
        {
            SetSettings();

            // ID 1 ignores the parameters argument, so an empty string is passed.
            variableChooser = es.GetSQLResults(1, "", sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

            // The chosen entry comes back to Execute as the string of this input.
            designer.AddInput("Variable Chooser").WithListBrowser(variableChooser);

            designer.AddOutput("Variable Info (delimited by semicolon)").AsString().WithDescription("General Information of the Variable Queried");
            designer.AddOutput("Variable Name").AsString().WithDescription("Name of the Variable Queried");
            designer.AddOutput("Variable Path").AsString().WithDescription("Path of the Variable Queried");
            designer.AddOutput("Variable GUID").AsString().WithDescription("GUID of the Variable Queried");
            designer.AddOutput("Variable Value").AsString().WithDescription("Value of the Variable Queried");
            designer.AddOutput("SQL Server").AsString().WithDescription("Name of the SQL Server Connected to");
            designer.AddOutput("SQL Database").AsString().WithDescription("Name of the SQL Database Connected to");
            designer.AddOutput("Trusted Connection").AsString().WithDescription("True/False if Trusted Connection was used to Authenticate");
            designer.AddOutput("SQL User ID").AsString().WithDescription("SQL Server User ID if Trusted Connection was not used");
            // Execute fills this from getSP(1), which names the same procedure that ID 3 runs.
            designer.AddOutput("Stored Procedure Used").AsString().WithDescription("Stored Procedure Executed to Get Results");

            // Design reassigns the list from a fresh query on every call.
            variableChooser.Clear();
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
            SetSettings();

            Dictionary<string, object> output = new Dictionary<string, object>();

            string parameters = "";
            string varInfo = "";
            string varName = "";
            string varPath = "";
            string varGUID = "";
            string varValue = "";
            string sqlText = "";

            varInfo = request.Inputs["Variable Chooser"].AsString();
            // The entry needs at least three fields or indexing throws IndexOutOfRangeException;
            // only the GUID at index 2 is used.
            string[] varInfoArray = varInfo.Split(';');
            varGUID = varInfoArray[2].Trim().ToUpper();
            // GetSQLResults sends "1" as the integer @ExecType and the GUID as @VariableGUID; for
            // example, GUID "ab12" gives "1;AB12".
            parameters = "1" + ";" + varGUID;
            queryResults = es.GetSQLResults(3, parameters, sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);
            // ID 3 returns exactly one string, the @VarResults output, which here replaces the
            // chooser entry.
            varInfo = queryResults[0];
            queryResults.Clear();
            string[] varInfoArray2 = varInfo.Split(';');
            // The result must have at least four fields, in the order name, path, GUID, value.
            varName = varInfoArray2[0].Trim();
            varPath = varInfoArray2[1].Trim();
            varGUID = varInfoArray2[2].Trim().ToUpper();
            varValue = varInfoArray2[3].Trim();
            // IDs 1 and 3 map to the same procedure name, so this reports the procedure that
            // actually ran.
            sqlText = es.getSP(1);

            // Published as returned by the procedure, not as chosen in the list.
            output.Add("Variable Info (delimited by semicolon)", varInfo);
            output.Add("Variable Name", varName);
            output.Add("Variable Path", varPath);
            output.Add("Variable GUID", varGUID);
            output.Add("Variable Value", varValue);
            output.Add("SQL Server", sqlServer);
            output.Add("SQL Database", sqlDB);
            output.Add("Trusted Connection", sqlTrustedConnection);
            output.Add("SQL User ID", sqlUserID);
            output.Add("Stored Procedure Used", sqlText);

            response.Publish(output);
        }
        #endregion
    }
    #endregion
}
