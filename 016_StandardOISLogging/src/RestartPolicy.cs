/*
 * Lists log records flagged for restart. Execute runs the select procedure with the restart flag
 * bound to 1 and publishes each returned row as a filterable OISLogInfoAdapter, together with
 * their count. When file output is enabled, it also appends each row to its per-row log file with
 * the failure status relabelled as restarting. Settings handling, file naming and the row format
 * work as in FailureLog, but this class takes no record inputs of its own.
 */
using System;
using System.Collections.Generic;
using Pellelix.QuickIntegrationKit;

using System.IO;
using System.Collections;

namespace StandardOISLogging
{
    [PellelixObject("Restart",
        Description = "Restart Policy Information Query from Standard OIS Log")]
    public class RestartPolicy : IPellelixObject
    {
        /// <summary>
        /// Must be assigned before Design or Execute, both of which call SetSettings first.
        /// </summary>
        private StandardOISLoggingSettings settings;

        [PellelixOutput]
        [PellelixConfiguration]
        public StandardOISLoggingSettings Settings
        {
            get { return settings; }
            set { settings = value; }
        }

        //SQL Variables
        bool sqlTrustedConnection = true;
        String sqlServer = "", sqlDB = "", sqlUserID = "", sqlPassword = "";

        //Output & File System Variables
        Boolean fileSystemOutputEnabled = true;
        WriteToFile wf = new WriteToFile();
        String standardOISLogDirectory = "";

        public void SetSettings()
        {
            sqlServer = settings.SQLServerName;
            sqlDB = settings.SQLServerDatabase;
            sqlTrustedConnection = settings.SQLTrustedConnection;
            sqlUserID = settings.SQLUserID;
            sqlPassword = settings.SQLPassword;

            fileSystemOutputEnabled = settings.FileSystemOutputEnabled;
        }

        /// <summary>
        /// Declares no record inputs, since the select binds only the restart flag, which Execute
        /// fixes.
        /// </summary>
        public void Design(IPellelixDesigner designer)
        {
            try
            {
                SetSettings();

                if (fileSystemOutputEnabled)
                {
                    //Setup Input and Outputs Defaults based on environment
                    string x86 = wf.ProgramFilesx86();
                    string outputPath = x86 + @"\Pellelix Software\Pellelix Integration Server\Action Server\Logs";

                    designer.AddInput("Standard OIS Logging Output File Path").WithFolderBrowser().WithDefaultValue(outputPath);

                    //Standard OIS Logging File Path Ouput
                    designer.AddOutput("Standard OIS Logging Output File Path").AsString().WithDescription("File Path of the Standard OIS Logging Output File");
                }

                //Restart Log Policy Count Output
                designer.AddOutput("Log Restart Policy Count").AsNumber().WithDescription("Count of Logs Returned for Policy Restart");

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
                SetSettings();

                Dictionary<String, Object> resultsOIS = new Dictionary<String, Object>();

                //Establish SQL Connection
                ExecuteSQL sql = new ExecuteSQL();

                //Lists Used to hold data from SQL
                List<string> sqlResults = new List<String>();
                List<string> sqlParameters = new List<String>();

                //Set Ouput File
                if (fileSystemOutputEnabled) standardOISLogDirectory = request.Inputs["Standard OIS Logging Output File Path"].AsString();

                //Append Paramters for SQL Query
                sqlParameters.Add("0");
                // The select sends only entry 9, but GetSQLResults reads all 11 entries and
                // converts entries 0, 9 and 10 to numbers. The empty placeholders must therefore
                // be present and those three entries numeric.
                sqlParameters.Add("");
                sqlParameters.Add("");
                sqlParameters.Add("");
                sqlParameters.Add("");
                sqlParameters.Add("");
                sqlParameters.Add("");
                sqlParameters.Add("");
                sqlParameters.Add("");
                // Entry 9 set to "1" binds @RequiresRestart to 1.
                sqlParameters.Add("1");
                sqlParameters.Add("0");

                //Execute SQL Statment
                sqlResults = sql.GetSQLResults(3, sqlParameters, sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                //Build Publish Response
                IEnumerable<OISLogInfoAdapter> oisLog = GetOISLogData(sqlResults);
                // The value PublishRange returns is published below as the restart count output.
                int oisLogCount = response.WithFiltering().PublishRange(oisLog);

                response.Publish("Log Restart Policy Count", oisLogCount);

                if (fileSystemOutputEnabled)
                {
                    //Split SQL response for Log Writing
                    string logFileName = "";
                    // Stays empty when no rows come back, so the published path is then an empty
                    // string; otherwise it holds the last row's path.
                    string logFilePath = "";

                    foreach (string sqlResultsSplit in sqlResults)
                    {
                        string[] logs = sqlResultsSplit.Split(';');

                        logFileName = "PSLogs." + DateTime.Parse(logs[2]).ToString("yyyyMMddHHmmss") + "." + logs[0] + ".log";
                        logFilePath = standardOISLogDirectory + "\\" + logFileName;

                        FileInfo standardOISLogFile = new FileInfo(logFilePath);

                        //Write as as Restarting - Instead of Failure
                        string resultsSplit = sqlResultsSplit.Replace("3 - Failure", "5 - Restarting");
                        // Only the written line changes. Replace swaps every occurrence of the
                        // text anywhere in the row, and the adapters already published keep the
                        // original status.
                        wf.writeToFile(standardOISLogFile, resultsSplit);
                    }

                    // Added once after the loop, so with several rows only the last file's path is
                    // output.
                    resultsOIS.Add("Standard OIS Logging Output File Path", logFilePath);
                }

                //Dictionary Results Outputs
                response.Publish(resultsOIS);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Builds the same folder-suffixed adapters as FailureLog and is walked when PublishRange
        /// enumerates it in Execute.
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
