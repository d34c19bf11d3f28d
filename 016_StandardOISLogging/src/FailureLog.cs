/*
 * Marks an existing log record as failed. Execute sends an update through ExecuteSQL with the
 * status set to "3 - Failure" and the end flag off, then publishes each returned row as a
 * filterable OISLogInfoAdapter. When file output is enabled it also appends each row to a per-row
 * file through WriteToFile, and it then echoes the inputs back as outputs. Design declares the
 * same input and output names that Execute reads and publishes, so the two must stay identical.
 * Both methods first copy the configured settings into fields through SetSettings.
 */
using System;
using System.Collections.Generic;
using Pellelix.QuickIntegrationKit;

using System.IO;
using System.Collections;

namespace StandardOISLogging
{
    [PellelixObject("Failure",
        Description = "Failure Update to Standard OIS Log")]
    public class FailureLog : IPellelixObject
    {
        /// <summary>
        /// Assigned through Settings and dereferenced by SetSettings, so it must be non-null before
        /// Design or Execute runs.
        /// </summary>
        private StandardOISLoggingSettings settings;

        [PellelixConfiguration]
        [PellelixOutput]
        public StandardOISLoggingSettings Settings
        {
            get { return settings; }
            set { settings = value; }
        }

        //SQL Variables
        bool sqlTrustedConnection = true;
        /// <summary>
        /// These defaults are overwritten by SetSettings at the start of Design and Execute.
        /// </summary>
        String sqlServer = "", sqlDB = "", sqlUserID = "", sqlPassword = "";

        //Output & File System Variables
        Boolean fileSystemOutputEnabled = true;
        /// <summary>
        /// Used in Design to find the default folder and in Execute to write the log lines.
        /// </summary>
        WriteToFile wf = new WriteToFile();
        /// <summary>
        /// Assigned in Execute only when file output is enabled, and added to every published row
        /// by GetOISLogData.
        /// </summary>
        String standardOISLogDirectory = "";

        /// <summary>
        /// Copies the connection values and the file-output switch into fields, so each Design or
        /// Execute call works from the current configuration.
        /// </summary>
        public void SetSettings()
        {
            sqlServer = settings.SQLServerName;
            sqlDB = settings.SQLServerDatabase;
            sqlTrustedConnection = settings.SQLTrustedConnection;
            sqlUserID = settings.SQLUserID;
            sqlPassword = settings.SQLPassword;

            fileSystemOutputEnabled = settings.FileSystemOutputEnabled;
        }

        public void Design(IPellelixDesigner designer)
        {
            try
            {
                SetSettings();

                // The folder input and the path output are declared only in this branch. Execute
                // reads that input under the same condition, so the two checks must stay in step.
                if (fileSystemOutputEnabled)
                {
                    //Setup Input and Outputs Defaults based on environment
                    string x86 = wf.ProgramFilesx86();
                    // The default folder is the 32-bit Program Files folder returned by
                    // ProgramFilesx86, followed by a fixed subfolder path.
                    string outputPath = x86 + @"\Pellelix Software\Pellelix Integration Server\Action Server\Logs";

                    designer.AddInput("Standard OIS Logging Output File Path").WithFolderBrowser().WithDefaultValue(outputPath);

                    //Standard OIS Logging File Path Ouput
                    designer.AddOutput("Standard OIS Logging Output File Path").AsString().WithDescription("File Path of the Standard OIS Logging Output File");
                }

                //Required Inputs
                designer.AddInput("OISLoggingID");
                // Only OISLoggingID and this flag are required, and every other input may be left
                // empty.
                designer.AddInput("Policy Requires Restart").WithBooleanBrowser().WithDefaultValue(true);

                //Non-Required Additional Inputs for Flexible Customized Policies / Workflows
                designer.AddInput("Policy Name").NotRequired();
                designer.AddInput("Stage").NotRequired();
                designer.AddInput("Job ID").NotRequired();
                designer.AddInput("Custom Field 01").NotRequired();
                designer.AddInput("Custom Field 02").NotRequired();
                designer.AddInput("Custom Field 03").NotRequired();
                designer.AddInput("Custom Field 04").NotRequired();

                //Input Data - Circulated
                designer.AddOutput("Input - OISLoggingID").AsNumber().WithDescription("OISLoggingID to be used as the Unique Reference to OISLoggingID in the STANDARD_OIS_LOGGING Table");
                designer.AddOutput("Input - Policy Requires Restart").AsString().WithDescription("True/False if the Policy being Logged Requires Restart");
                designer.AddOutput("Input - Policy Name").AsString().WithDescription("Policy Name within the Entire Workflow being Logged");
                designer.AddOutput("Input - Stage").AsString().WithDescription("Stage of the Policy within the Entire Workflow being Logged");
                designer.AddOutput("Input - Job ID").AsString().WithDescription("Unique Concatenation ID made up of Policy Components of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 01").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 02").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 03").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 04").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");

                //Formating for Filter Display
                designer.AddCorellatedData(typeof(OISLogInfoAdapter));
            }
            catch (Exception)
            {
                throw;
            }
        }

        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            try
            {
                // Must come first, because fileSystemOutputEnabled and the connection values used
                // below are loaded here.
                SetSettings();

                Dictionary<String, Object> resultsOIS = new Dictionary<String, Object>();

                //Establish SQL Connection
                ExecuteSQL sql = new ExecuteSQL();

                //Lists Used to hold data from SQL
                List<string> sqlResults = new List<String>();
                List<string> sqlParameters = new List<String>();

                //Inputs
                String createdOISLoggingID = request.Inputs["OISLoggingID"].AsString();
                String policyName = request.Inputs["Policy Name"].AsString();
                String stage = request.Inputs["Stage"].AsString();
                String jobID = request.Inputs["Job ID"].AsString();
                String customField01 = request.Inputs["Custom Field 01"].AsString();
                String customField02 = request.Inputs["Custom Field 02"].AsString();
                String customField03 = request.Inputs["Custom Field 03"].AsString();
                String customField04 = request.Inputs["Custom Field 04"].AsString();
                Boolean requiresRestart = request.Inputs["Policy Requires Restart"].AsBoolean();

                //Convert Restart to character for Switch in SQL SELECT
                string requiresRestartText = "";

                // The flag becomes entry 9 of the parameter list, which GetSQLResults converts
                // with Convert.ToInt16. It must therefore be "1" or "0" rather than "True" or
                // "False".
                if (requiresRestart == true)
                {
                    requiresRestartText = "1";
                }
                else
                {
                    requiresRestartText = "0";
                }

                //Set Ouput File
                if (fileSystemOutputEnabled) standardOISLogDirectory = request.Inputs["Standard OIS Logging Output File Path"].AsString();

                //Append Paramters for SQL Query
                sqlParameters.Add(createdOISLoggingID);
                // The entries follow the positional layout that GetSQLResults expects: 0 ID, 1
                // status fixed to "3 - Failure", 2 stage, 3 policy name, 4 job ID, 5 to 8 custom
                // fields, 9 restart and 10 end fixed to "0".
                sqlParameters.Add("3 - Failure");
                sqlParameters.Add(stage);
                sqlParameters.Add(policyName);
                sqlParameters.Add(jobID);
                sqlParameters.Add(customField01);
                sqlParameters.Add(customField02);
                sqlParameters.Add(customField03);
                sqlParameters.Add(customField04);
                sqlParameters.Add(requiresRestartText);
                sqlParameters.Add("0");

                //Execute SQL Statment
                sqlResults = sql.GetSQLResults(2, sqlParameters, sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                //Build Publish Response
                IEnumerable<OISLogInfoAdapter> oisLog = GetOISLogData(sqlResults);
                // GetOISLogData is an iterator, so its adapters are built while PublishRange walks
                // it and read standardOISLogDirectory at that moment. The folder is therefore
                // assigned above, before this call.
                response.WithFiltering().PublishRange(oisLog);

                if (fileSystemOutputEnabled)
                {
                    //Split SQL response for Log Writing
                    foreach (string sqlResultsSplit in sqlResults)
                    {
                        // Field 2 must parse with DateTime.Parse or the whole Execute throws.
                        // WriteToFile also reads the row and needs at least 13 fields.
                        string[] logs = sqlResultsSplit.Split(';');

                        // The file name uses the row's date and its field 0, for example
                        // "PSLogs.20240105151500.42.log"; HH is a 24-hour clock.
                        String logFileName = "PSLogs." + DateTime.Parse(logs[2]).ToString("yyyyMMddHHmmss") + "." + logs[0] + ".log";
                        // Each row gets its own file name, and writing appends, so rows that share
                        // both an ID and a timestamp end up in the same file.
                        String logFilePath = standardOISLogDirectory + "\\" + logFileName;

                        FileInfo standardOISLogFile = new FileInfo(logFilePath);

                        wf.writeToFile(standardOISLogFile, sqlResultsSplit);

                        // With more than one result row, the last row's path is published.
                        resultsOIS["Standard OIS Logging Output File Path"] = logFilePath;
                    }
                }

                //Inputs Output
                resultsOIS.Add("Input - OISLoggingID", createdOISLoggingID);
                // Dictionary.Add throws on a duplicate key. These keys differ from the path key
                // set in the loop, so each is added only once.
                resultsOIS.Add("Input - Policy Requires Restart", requiresRestart);
                resultsOIS.Add("Input - Policy Name", policyName);
                resultsOIS.Add("Input - Stage", stage);
                resultsOIS.Add("Input - Job ID", jobID);
                resultsOIS.Add("Input - Custom Field 01", customField01);
                resultsOIS.Add("Input - Custom Field 02", customField02);
                resultsOIS.Add("Input - Custom Field 03", customField03);
                resultsOIS.Add("Input - Custom Field 04", customField04);

                //Dictionary Results Outputs
                response.Publish(resultsOIS);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Adds the output folder and a trailing backslash to each row as one more ';'-separated
        /// field, turning "row" into "row;folder\", and wraps the result in an adapter.
        /// </summary>
        IEnumerable<OISLogInfoAdapter> GetOISLogData(List<string> oisLogData)
        {
            foreach (string logData in oisLogData)
            {
                yield return new OISLogInfoAdapter(logData + ';' + standardOISLogDirectory + @"\");
            }

        }
    }
}
