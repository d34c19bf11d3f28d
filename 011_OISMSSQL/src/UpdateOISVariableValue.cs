/*
 * Pellelix object that sets a new value for one variable through stored procedure ID 2. Design
 * loads the chooser list from ID 1, as GetOISVariableInfo does, and adds inputs for picking a
 * variable from that list or by GUID. Execute takes the GUID from the chosen entry or from the
 * GUID input, sends "GUID;value" to GetSQLResults, and reads the old value from the fifth field of
 * the first returned row. With the chooser, name and path come from the entry and the info string
 * is rebuilt; without it, they come from the returned row. All values are published together with
 * the connection details.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Pellelix.QuickIntegrationKit;

namespace OISMSSQL
{
    #region Update OIS Variable Value
    /// <summary>
    /// Pellelix QuickIntegartionKit Object used to Update OIS Variable Value in MSSQL Pellelix Database
    /// </summary>
    [PellelixObject("Update OIS Variable Value", ShowFilters = false, Description = "Update OIS Specific Variable Value in the configured target Pellelix MSSQL Server and Database.")]
    public class UpdateOISVariableValue : IPellelixObject
    {
        #region Variable Declaration
        private MSSQLConnectionSettings settings;
        private string sqlServer = "";
        private string sqlDB = "";
        private bool sqlTrustedConnection;
        private string sqlUserID = "";
        private string sqlPassword = "";
        /// <summary>
        /// Entries from procedure ID 1, in the form name;path;GUID;...
        /// </summary>
        private List<string> variableChooser = new List<string>();
        private List<string> updateResults = new List<string>();
        #endregion

        /// <summary>
        /// One ExecuteSQL shared by Design and Execute; each call replaces its connection fields.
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

            variableChooser = es.GetSQLResults(1, "", sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

            // Defaults to True, so the list entry is used unless this is switched off.
            designer.AddInput("Use Variable Chooser").WithBooleanBrowser().WithDefaultValue("True");
            designer.AddInput("Variable Chooser").WithListBrowser(variableChooser);
            // Optional because Execute reads it only when Use Variable Chooser is false.
            designer.AddInput("Variable GUID").NotRequired().ToString();
            designer.AddInput("New Variable Value").ToString();

            designer.AddOutput("Use Variable Chooser").AsString().WithDescription("True/False Value on whether the Variable Chooser was used");
            designer.AddOutput("Variable Info (delimited by semicolon)").AsString().WithDescription("General Information of the Variable Queried");
            designer.AddOutput("Variable Name").AsString().WithDescription("Name of the Variable Updated");
            designer.AddOutput("Variable Path").AsString().WithDescription("Path of the Variable Queried");
            designer.AddOutput("Variable GUID").AsString().WithDescription("GUID of the Variable Updated");
            designer.AddOutput("New Variable Value").AsString().WithDescription("New Value of the Variable Updated");
            designer.AddOutput("Old Variable Value").AsString().WithDescription("Previous Value of the Variable Updated");
            designer.AddOutput("SQL Server").AsString().WithDescription("Name of the SQL Server Connected to");
            designer.AddOutput("SQL Database").AsString().WithDescription("Name of the SQL Database Connected to");
            designer.AddOutput("Trusted Connection").AsString().WithDescription("True/False if Trusted Connection was used to Authenticate");
            designer.AddOutput("SQL User ID").AsString().WithDescription("SQL Server User ID if Trusted Connection was not used");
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

            Boolean useVariableChooser = false;
            string updateInput = "";
            string updateInfo = "";
            string varName = "";
            string varPath = "";
            string varGUID = "";
            string varValue = "";
            string varOldValue = "";
            string sqlText = "";

            varValue = request.Inputs["New Variable Value"].AsString();
            // Selects the source of the GUID, and also of the name and path outputs.
            useVariableChooser = request.Inputs["Use Variable Chooser"].AsBoolean();
            if (useVariableChooser == true)
            {
                updateInfo = request.Inputs["Variable Chooser"].AsString();
                // Chooser entry fields are name, path and GUID at indexes 0 to 2; fewer than three
                // fields throws.
                string[] updateInfoArray = updateInfo.Split(';');
                varName = updateInfoArray[0].Trim();
                varPath = updateInfoArray[1].Trim();
                varGUID = updateInfoArray[2].Trim().ToUpper();
            }
            else
            {
                // Used as typed here, with no trimming or upper-casing at this point;
                // GetSQLResults trims it later.
                varGUID = request.Inputs["Variable GUID"].AsString();
            }

            // Example: GUID "AB12" and value "42" give "AB12;42". GetSQLResults splits on ';' and
            // trims both parts, so the value sent is the text up to any semicolon in it, without
            // surrounding spaces.
            updateInput = varGUID + ";" + varValue;
            updateResults = es.GetSQLResults(2, updateInput, sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);
            // The first row returned by the procedure must have at least five fields; index 4 is
            // read as the old value.
            updateInfo = updateResults[0];
            string[] updateInfoArray2 = updateInfo.Split(';');
            varOldValue = updateInfoArray2[4];
            // Without the chooser, name and path come from the returned row, which is also
            // published as the info string.
            if (useVariableChooser == false)
            {
                varName = updateInfoArray2[0];
                varPath = updateInfoArray2[1];
            }
            else
            {
                // Rebuilt as name;path;GUID;new;old, for example "Counter;\Folder;AB12;42;41".
                updateInfo = varName + ";" +
                    varPath + ";" +
                    varGUID + ";" +
                    varValue + ";" +
                    varOldValue;
            }

            updateResults.Clear();
            // Reports the procedure mapped to ID 2, the one that ran.
            sqlText = es.getSP(2);

            // Published as the input's string form, not the parsed Boolean.
            output.Add("Use Variable Chooser", request.Inputs["Use Variable Chooser"].AsString());
            output.Add("Variable Info (delimited by semicolon)", updateInfo);
            output.Add("New Variable Value", varValue);
            output.Add("Old Variable Value", varOldValue);
            output.Add("Variable Name", varName);
            output.Add("Variable Path", varPath);
            output.Add("Variable GUID", varGUID);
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
