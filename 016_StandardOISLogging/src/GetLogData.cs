/*
 * Queries the log store through ExecuteSQL with fixed values, publishes each returned row as an
 * OISLogInfoAdapter together with a Log Count, and can also write every row to its own file.
 * Design and Execute both begin with SetSettings, which copies Settings into private fields that
 * the rest of the code reads. The file-output flag decides both which inputs Design registers and
 * which input Execute reads, so the two must stay in step. Rows come back as semicolon-separated
 * strings whose field 2 must parse as a date.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace StandardOISLogging
{
    [PellelixObject("Get Log Data", Description = "Get Log Information Query from Standard OIS Log")]
    public class GetLogData : IPellelixObject
    {
        #region OIS Object Properties

        /// <summary>
        /// Set by the host through the Settings property; SetSettings reads it without a null
        /// check, so it must be assigned before Design or Execute.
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
        /// Assigned in Execute only when file output is on; otherwise it keeps its earlier value,
        /// which GetOISLogData still appends to every row.
        /// </summary>
        private string standardOISLogDirectory = "";

        #endregion Variables

        #region SetSettings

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

                // Execute reads the directory input under the same flag, so changing one without
                // the other leaves Execute asking for an input Design never added.
                if (fileSystemOutputEnabled == true)
                {
                    String defaultLogDir = wf.ProgramFilesx86() + "\\Pellelix Software\\Pellelix Integration Server\\Action Server\\Logs";

                    // This key must match the one read in Execute and the one added to outputOIS;
                    // here it says "File Directory", where Start and Success use "File Path".
                    designer.AddInput("Standard OIS Logging Output File Directory")
                        .WithFolderBrowser()
                        .WithDefaultValue(defaultLogDir);
                    designer.AddOutput("Standard OIS Logging Output File Directory").AsString()
                        .WithDescription("File Path of the Standard OIS Logging Output File");
                }

                designer.AddOutput("Log Count").AsNumber()
                    .WithDescription("Count of Logs Returned");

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

                if (fileSystemOutputEnabled) standardOISLogDirectory = request.Inputs["Standard OIS Logging Output File Directory"].AsString();

                // Eleven fixed values: "0", eight empty strings, then "0" twice, in the slots
                // where Start and Success put their ID, status, stage, policy name, job ID and
                // custom fields.
                oisLogInput.Add("0");
                oisLogInput.Add("");
                oisLogInput.Add("");
                oisLogInput.Add("");
                oisLogInput.Add("");
                oisLogInput.Add("");
                oisLogInput.Add("");
                oisLogInput.Add("");
                oisLogInput.Add("");
                oisLogInput.Add("0");
                oisLogInput.Add("0");

                // Selector 3, where Start passes 1 and Success 2.
                oisLogData = executeSQL.GetSQLResults(3, oisLogInput, sqlServer, sqlDB,
                    sqlTrustedConnection, sqlUserID, sqlPassword);

                //*******************************
                //** Required Return 
                //*******************************

                IEnumerable<OISLogInfoAdapter> oisLogInfo = GetOISLogData(oisLogData);

                // oisLogInfo is lazy, so GetOISLogData runs during PublishRange and reads
                // standardOISLogDirectory as set above; the number PublishRange returns is
                // published as Log Count.
                int count = response.WithFiltering().PublishRange(oisLogInfo);

                response.Publish("Log Count", count);

                //*******************************
                //** Optional Second Return 
                //*******************************

                if (fileSystemOutputEnabled == true)
                {
                    string fileName = "";
                    string fullPath = "";

                    foreach (string oisLog in oisLogData)
                    {
                        // DateTime.Parse on field 2 uses the current culture; a row that does not
                        // parse, or has fewer than three fields, throws before outputOIS is
                        // published.
                        string[] splitOISLog = oisLog.Split(';');

                        // "HH" gives a 24-hour hour. A timestamp at 15:07:09 ends in 150709,
                        // giving PSLogs.yyyyMMdd150709.<field 0>.log.
                        fileName = "PSLogs."
                            + DateTime.Parse(splitOISLog[2]).ToString("yyyyMMddHHmmss")
                            + "."
                            + splitOISLog[0] +
                            ".log";

                        fullPath = standardOISLogDirectory + "\\" + fileName;

                        FileInfo fileToWrite = new FileInfo(fullPath);

                        // Replace works on the whole row, so a status string gains the prefix
                        // wherever it appears: "1 - Success" is written as "6 - Retrieving Log
                        // Data  1 - Success". Only the file copy changes; the published adapters
                        // keep the plain row.
                        string oisLogSearchDescription = oisLog.Replace("0 - Start", "6 - Retrieving Log Data  0 - Start");
                        oisLogSearchDescription = oisLogSearchDescription.Replace("1 - Success", "6 - Retrieving Log Data  1 - Success");
                        oisLogSearchDescription = oisLogSearchDescription.Replace("2 - Warning", "6 - Retrieving Log Data  2 - Warning");
                        oisLogSearchDescription = oisLogSearchDescription.Replace("3 - Failure", "6 - Retrieving Log Data  3 - Failure");
                        oisLogSearchDescription = oisLogSearchDescription.Replace("4 - Completed", "6 - Retrieving Log Data  4 - Completed");

                        wf.writeToFile(fileToWrite, oisLogSearchDescription);
                    }

                    // Added once after the loop and ending in a backslash, so it names the folder
                    // rather than a file, and it is published even when no rows came back.
                    outputOIS.Add("Standard OIS Logging Output File Directory",
                        standardOISLogDirectory + "\\");
                }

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
        /// Appends the directory and a backslash as one more field, so row "a;b;c" with directory
        /// "Logs" becomes "a;b;c;Logs\" before it reaches the adapter.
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
