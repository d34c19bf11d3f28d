/*
 * Sends the request's OISLoggingID with the status "1 - Success", plus stage, policy name, job ID
 * and four custom fields, to ExecuteSQL, publishes every returned row as an OISLogInfoAdapter and
 * echoes each input back as an "Input - " output. SetSettings runs first in Design and Execute,
 * copying Settings into private fields. With file output enabled, each returned row is also
 * written to its own file and the last file's full path is published. Rows are
 * semicolon-separated, with a date in field 2.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace StandardOISLogging
{
    [PellelixObject("Success", Description = "Success Update to Standard OIS Log")]
    public class SuccessLog :  IPellelixObject
    {
        #region OIS Object Properties

        /// <summary>
        /// Assigned by the host; Design and Execute both read it through SetSettings, which fails
        /// with a NullReferenceException if it is unset.
        /// </summary>
        private StandardOISLoggingSettings settings;

        [PellelixOutput]
        [PellelixConfiguration]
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
        /// Read lazily by GetOISLogData, so it must be assigned before PublishRange enumerates the
        /// rows, as Execute does.
        /// </summary>
        private string standardOISLogDirectory = "";

        #endregion Variables

        #region SetSettings

        /// <summary>
        /// Copies every setting on each call, so the fields never hold values from an older
        /// configuration once Design or Execute has started.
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

                // Design and Execute must check the same flag: Execute reads the path input only
                // when it is true, and Design adds it only then.
                if (fileSystemOutputEnabled == true)
                {
                    String defaultLogDir = wf.ProgramFilesx86() + "\\Pellelix Software\\Pellelix Integration Server\\Action Server\\Logs";

                    designer.AddInput("Standard OIS Logging Output File Path")
                        .WithFolderBrowser()
                        .WithDefaultValue(defaultLogDir);
                    designer.AddOutput("Standard OIS Logging Output File Path").AsString()
                        .WithDescription("File Path of the Standard OIS Logging Output File");
                }

                // Only OISLoggingID is required here; Start instead requires Policy Name and Stage
                // and has no ID input.
                designer.AddInput("OISLoggingID");
                designer.AddInput("Policy Name").NotRequired();
                designer.AddInput("Stage").NotRequired();
                designer.AddInput("Job ID").NotRequired();
                designer.AddInput("Custom Field 01").NotRequired();
                designer.AddInput("Custom Field 02").NotRequired();
                designer.AddInput("Custom Field 03").NotRequired();
                designer.AddInput("Custom Field 04").NotRequired();


                designer.AddOutput("Input - OISLoggingID").AsNumber()
                    .WithDescription("OISLoggingID to be used as the Unique Reference to OISLoggingID in the STANDARD_OIS_LOGGING Table");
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
                
                // The ID is read as a string and passed unchanged into slot 0 of the query list
                // and into the "Input - OISLoggingID" output.
                String oisLoggingID = request.Inputs["OISLoggingID"].AsString();
                String policyName =request.Inputs["Policy Name"].AsString();
                String stage = request.Inputs["Stage"].AsString();
                String jobid = request.Inputs["Job ID"].AsString();
                String custField1 =request.Inputs["Custom Field 01"].AsString();
                String custField2 = request.Inputs["Custom Field 02"].AsString();
                String custField3 = request.Inputs["Custom Field 03"].AsString();
                String custField4 =request.Inputs["Custom Field 04"].AsString();

                // Same eleven-slot layout as Start, with the ID in slot 0 where Start sends "0",
                // and "1 - Success" as the status.
                oisLogInput.Add(oisLoggingID);
                oisLogInput.Add("1 - Success");
                oisLogInput.Add(stage);
                oisLogInput.Add(policyName);
                oisLogInput.Add(jobid);
                oisLogInput.Add(custField1);
                oisLogInput.Add(custField2);
                oisLogInput.Add(custField3);
                oisLogInput.Add(custField4);
                oisLogInput.Add("0");
                oisLogInput.Add("0");

                // Selector 2; Start uses 1 and Get Log Data 3.
                oisLogData = executeSQL.GetSQLResults(2, oisLogInput, sqlServer, sqlDB,
                    sqlTrustedConnection, sqlUserID, sqlPassword);

                //*******************************
                //** Required Return 
                //*******************************

                IEnumerable<OISLogInfoAdapter> oisLogInfo = GetOISLogData(oisLogData);
                // PublishRange enumerates GetOISLogData here, so each adapter gets the directory
                // read a few lines above.
                response.WithFiltering().PublishRange(oisLogInfo);

                //*******************************
                //** Optional Second Return 
                //*******************************

                if (fileSystemOutputEnabled == true)
                {
                    // Rows are processed in order and the path key is overwritten each time
                    // through the indexer, so the published path is the last row's; Add would
                    // throw on the second row. No rows leaves the key unset.
                    foreach (String oisLog in oisLogData)
                    {
                        // A row with fewer than three fields, or a field 2 that DateTime.Parse
                        // cannot read under the current culture, throws here after the adapters
                        // were published but before outputOIS is.
                        string[] splitOISLog = oisLog.Split(';');

                        // With "HH", a time of 15:07:09 becomes 150709.
                        String fileName = "PSLogs."
                            + DateTime.Parse(splitOISLog[2]).ToString("yyyyMMddHHmmss")
                            + "."
                            + splitOISLog[0] +
                            ".log";

                        String fullPath = standardOISLogDirectory + "\\" + fileName;

                        FileInfo fileToWrite = new FileInfo(fullPath);

                        // Writes the row text unchanged; only Get Log Data adds the "6 -
                        // Retrieving Log Data" prefix.
                        wf.writeToFile(fileToWrite, oisLog);

                        outputOIS["Standard OIS Logging Output File Path"] =
                            fullPath;
                    }
                }


                // Keys are added after the loop into a dictionary created this call, so they
                // cannot collide with each other or with the path key.
                outputOIS.Add("Input - OISLoggingID", oisLoggingID);
                outputOIS.Add("Input - Policy Name", policyName);
                outputOIS.Add("Input - Stage", stage);
                outputOIS.Add("Input - Job ID", jobid);
                outputOIS.Add("Input - Custom Field 01", custField1);
                outputOIS.Add("Input - Custom Field 02", custField2);
                outputOIS.Add("Input - Custom Field 03", custField3);
                outputOIS.Add("Input - Custom Field 04", custField4);

                // One Publish call carries the echoed inputs and, when set, the file path.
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
        /// Builds each adapter from the row plus a final field of directory and backslash: row
        /// "a;b;c" with directory "Logs" becomes "a;b;c;Logs\".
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
