/*
 * Sends the request's policy name, stage, job ID and four custom fields to ExecuteSQL with the
 * status "0 - Start", publishes each returned row as an OISLogInfoAdapter, and echoes every input
 * back as an "Input - " output. SetSettings runs first in both Design and Execute and copies
 * Settings into private fields that the rest of the code reads. When file output is enabled,
 * Design adds a folder input and Execute writes every returned row to its own file in that folder,
 * then publishes the last file's full path. Rows are semicolon-separated, with a date in field 2.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace StandardOISLogging
{
    [PellelixObject("Start", Description = "Start Update to Standard OIS Log")]
    public class StartLog : IPellelixObject
    {
        #region OIS Object Properties

        /// <summary>
        /// Assigned by the host through Settings; SetSettings dereferences it, so Design and
        /// Execute need it set first.
        /// </summary>
        private StandardOISLoggingSettings settings;

        [PellelixConfiguration]
        [PellelixOutput]
        public StandardOISLoggingSettings Settings
        {
            get { return settings; }
            set { settings = value; }
        }

        #endregion OIS Object Properties

        #region Variables

        private bool sqlTrustedConnection = true;
        private string sqlServer = "";
        private string sqlDB = "";
        private string sqlUserID = "";
        private string sqlPassword = "";
        private bool fileSystemOutputEnabled = true;

        WriteToFile wf = new WriteToFile();

        /// <summary>
        /// Set in Execute only when file output is on and read lazily by GetOISLogData during
        /// PublishRange.
        /// </summary>
        private string standardOISLogDirectory = "";

        #endregion Variables

        #region SetSettings

        /// <summary>
        /// Refreshes the working fields from Settings; every Design and Execute call runs it first,
        /// so a settings change takes effect on the next call.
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

        #endregion SetSettings

        #region Designer

        public void Design(IPellelixDesigner designer)
        {
            try
            {
                SetSettings();

                // The path input exists only under this flag, and Execute reads it under the same
                // flag; both keys must read "Standard OIS Logging Output File Path".
                if (fileSystemOutputEnabled == true)
                {
                    String defaultLogDir = wf.ProgramFilesx86() + "\\Pellelix Software\\Pellelix Integration Server\\Action Server\\Logs";

                    designer.AddInput("Standard OIS Logging Output File Path")
                        .WithFolderBrowser()
                        .WithDefaultValue(defaultLogDir);
                    designer.AddOutput("Standard OIS Logging Output File Path").AsString()
                        .WithDescription("File Path of the Standard OIS Logging Output File");
                }

                // Policy Name and Stage are required, the other five optional; each value is both
                // sent to the query and echoed as its "Input - " output.
                designer.AddInput("Policy Name");
                designer.AddInput("Stage");
                designer.AddInput("Job ID").NotRequired();
                designer.AddInput("Custom Field 01").NotRequired();
                designer.AddInput("Custom Field 02").NotRequired();
                designer.AddInput("Custom Field 03").NotRequired();
                designer.AddInput("Custom Field 04").NotRequired();

                designer.AddOutput("Input - Policy Name").AsString()
                    .WithDescription("Policy Name within the Entire Workflow being Logged");
                designer.AddOutput("Input - Stage").AsString()
                    .WithDescription("Stage of the Policy within the Entire Workflow being Logged");
                designer.AddOutput("Input - Job ID").AsString()
                    .WithDescription("Unique Concatenation ID made up of Policy Components of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 01").AsString()
                    .WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 02").AsString()
                    .WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 03").AsString()
                    .WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
                designer.AddOutput("Input - Custom Field 04").AsString()
                    .WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");

                designer.AddCorellatedData(typeof(OISLogInfoAdapter));                
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        #endregion Designer

        #region Execute

        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            try
            {
                SetSettings();

                Dictionary<string, object> outputOIS = new Dictionary<string, object>();

                ExecuteSQL executeSQL = new ExecuteSQL();
                List<string> oisLogData = new List<string>();
                List<string> oisLogInput = new List<string>();

                if (fileSystemOutputEnabled) standardOISLogDirectory = request.Inputs["Standard OIS Logging Output File Path"].AsString();
                
                String policyName =request.Inputs["Policy Name"].AsString();
                String stage = request.Inputs["Stage"].AsString();
                String jobid = request.Inputs["Job ID"].AsString();
                String custField1 =request.Inputs["Custom Field 01"].AsString();
                String custField2 = request.Inputs["Custom Field 02"].AsString();
                String custField3 = request.Inputs["Custom Field 03"].AsString();
                String custField4 =request.Inputs["Custom Field 04"].AsString();

                // Slot order: "0", the status "0 - Start", stage, policy name, job ID, the four
                // custom fields, then "0" twice. Stage precedes policy name here, the reverse of
                // the order the inputs are read in.
                oisLogInput.Add("0");
                oisLogInput.Add("0 - Start");
                oisLogInput.Add(stage);
                oisLogInput.Add(policyName);
                oisLogInput.Add(jobid);
                oisLogInput.Add(custField1);
                oisLogInput.Add(custField2);
                oisLogInput.Add(custField3);
                oisLogInput.Add(custField4);
                oisLogInput.Add("0");
                oisLogInput.Add("0");

                // Selector 1; Success sends 2 and Get Log Data 3 with the same list layout.
                oisLogData = executeSQL.GetSQLResults(1, oisLogInput, sqlServer, sqlDB,
                    sqlTrustedConnection, sqlUserID, sqlPassword);

                //*******************************
                //** Required Return 
                //*******************************

                IEnumerable<OISLogInfoAdapter> oisLogInfo = GetOISLogData(oisLogData);
                // The count PublishRange returns is not used here, unlike Get Log Data's Log
                // Count.
                response.WithFiltering().PublishRange(oisLogInfo);

                //*******************************
                //** Optional Second Return 
                //*******************************

                if (fileSystemOutputEnabled == true)
                {
                    // One file per returned row. The path key is set with the indexer because Add
                    // would throw on a second row's duplicate key; with no rows the key is never
                    // set.
                    foreach (String oisLog in oisLogData)
                    {
                        // Field 2 goes through DateTime.Parse, so a row without a parseable date
                        // there, or with fewer than three fields, throws before outputOIS is
                        // published; the adapters were already published above.
                        string[] splitOISLog = oisLog.Split(';');

                        // "HH" is a 24-hour hour, so 15:07:09 gives 150709 in the name.
                        String fileName = "PSLogs."
                            + DateTime.Parse(splitOISLog[2]).ToString("yyyyMMddHHmmss")
                            + "."
                            + splitOISLog[0] +
                            ".log";

                        String fullPath = standardOISLogDirectory + "\\" + fileName;

                        FileInfo fileToWrite = new FileInfo(fullPath);

                        // The row is written as it came back, without the relabelling Get Log Data
                        // applies.
                        wf.writeToFile(fileToWrite, oisLog);

                        // The published value is the full file path, file name included (the last
                        // row's).
                        outputOIS["Standard OIS Logging Output File Path"] =
                            fullPath;
                    }
                }

                // outputOIS is new on each call and the path key differs from these, so none of
                // these Add calls meets a duplicate.
                outputOIS.Add("Input - Policy Name", policyName);
                outputOIS.Add("Input - Stage", stage);
                outputOIS.Add("Input - Job ID", jobid);
                outputOIS.Add("Input - Custom Field 01", custField1);
                outputOIS.Add("Input - Custom Field 02", custField2);
                outputOIS.Add("Input - Custom Field 03", custField3);
                outputOIS.Add("Input - Custom Field 04", custField4);

                response.Publish(outputOIS);
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        #endregion Execute

        #region Take string and sbuild well formed object

        /// <summary>
        /// Lazy: each row gets the directory and a backslash appended as one more field, read from
        /// the field at enumeration time, not when this method is called.
        /// </summary>
        private IEnumerable<OISLogInfoAdapter> GetOISLogData(List<string> oisLogData)
        {
            foreach (String oisLog in oisLogData)
            {
                yield return new OISLogInfoAdapter(oisLog + ";"
                     + standardOISLogDirectory + "\\");
            }
        }

        #endregion Take string and sbuild well formed object
    }
}
