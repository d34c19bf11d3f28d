/*
 * Pellelix object that runs up to a configured number of SQL queries and publishes each result set
 * as XML, optionally also writing it to a file. Each slot has a query, a dataset name and, when
 * XMLFileOutput is on, an output file input, all named with a zero-padded slot prefix. SetSettings
 * runs at the start of both Design and Execute, so both see the same count, padding and file flag,
 * and the input names match. Execute skips slots that lack a query or dataset name and forces each
 * file name to end in ".xml". It calls ExecuteSQL.ExecuteSQLforXML once per slot on a new
 * instance, then publishes each slot's outputs with the connection details.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Pellelix.QuickIntegrationKit;

namespace OISMSSQL
{
    #region Generate XML from MSSQL
    /// <summary>
    /// Pellelix QuickIntegartionKit Object used to Generate XML from MSSQL Queries
    /// </summary>
    [PellelixObject("Generate XML from MSSQL", ShowFilters = false, Description = "Generate XML Output (XML File and/or Published Data) from MSSQL Query.")]
    public class GenerateXMLfromMSSQL : IPellelixObject
    {
        #region Variable Declaration
        private MSSQLConnectionSettings settings;
        private string sqlServer = "";
        private string sqlDB = "";
        private bool sqlTrustedConnection;
        private string sqlUserID = "";
        private string sqlPassword = "";
        /// <summary>
        /// Number of query slots, taken from XMLOutputCount (input default 10).
        /// </summary>
        private int queryCount;
        private int startCount = 1;
        private int padValue;
        /// <summary>
        /// Controls whether the file inputs and outputs exist and whether Execute writes files, so
        /// Design and Execute must read the same value.
        /// </summary>
        private bool xmlFileOutput;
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

            xmlFileOutput = settings.XMLFileOutput;
            queryCount = settings.XMLOutputCount;
            // Same padding rule as the deploy object: a count of 10 gives prefixes "01".."10", and
            // 120 gives "001".."120".
            padValue = queryCount.ToString().Length;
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
            SetSettings();

            string paddedIndex = startCount.ToString().PadLeft(padValue, '0');
            // Only slot 1's inputs are required; the file input exists only when file output is
            // on.
            if (xmlFileOutput == true)
            {
                designer.AddInput(paddedIndex + " XML Output File").WithFileBrowser();
            }
            designer.AddInput(paddedIndex + " SQL Query");
            designer.AddInput(paddedIndex + " SQL Dataset Name");

            // Slots 2 onward are added as optional inputs.
            for (int i = 2; i <= queryCount; i++)
            {
                string y = i.ToString().PadLeft(padValue, '0');
                if (xmlFileOutput == true)
                {
                    designer.AddInput(y + " XML Output File").WithFileBrowser().NotRequired();
                }
                designer.AddInput(y + " SQL Query").NotRequired();
                designer.AddInput(y + " SQL Dataset Name").NotRequired();
            }

            designer.AddOutput("SQL Server").AsString().WithDescription("Name of the SQL Server Script was Deployed on");
            designer.AddOutput("SQL Database").AsString().WithDescription("Name of the SQL Database Script was Deployed on");
            designer.AddOutput("Trusted Connection").AsString().WithDescription("True/False if Trusted Connection was used to Authenticate");
            designer.AddOutput("SQL User ID").AsString().WithDescription("SQL Server User ID if Trusted Connection was not used");
            // Filled by validQueryCount, which counts only slots that have both a query and a
            // dataset name.
            designer.AddOutput("SQL Query and XML Output Count").AsNumber().WithDescription("Number of Scripts Executed");

            for (int i = 1; i <= queryCount; i++)
            {
                string y = i.ToString().PadLeft(padValue, '0');
                designer.AddOutput(y + " SQL Query").AsString().WithDescription("SQL Query " + y);
                designer.AddOutput(y + " SQL Dataset Name").AsString().WithDescription("SQL Dataset Name " + y);
                designer.AddOutput(y + " XML Output").AsString().WithDescription("XML Output " + y);
                // The file name and path outputs exist only when file output is on, the same
                // condition under which Execute adds them.
                if (xmlFileOutput == true)
                {
                    designer.AddOutput(y + " XML Output Name").AsString().WithDescription("Name of XML Output " + y + " Generated");
                    designer.AddOutput(y + " XML Output Path").AsString().WithDescription("Path of XML Output " + y + " Generated");
                    designer.AddOutput(y + " XML Output Name and Path").AsString().WithDescription("Name and Path of XML Output " + y + " Generated");
                }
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
            SetSettings();

            Dictionary<string, object> output = new Dictionary<string, object>();
            string sqlQueryText = "";
            string dataSetName = "";
            string xmlOutputFileName = "";
            string xmlOutputFilePath = "";
            string xmlOutputFileNamePath = "";
            string fileExtension = ".xml";
            string xmlReturn = "";

            string paddedIndex = "";
            string queryInput = "";
            string dataSetNameInput = "";

            int validQueryCount = 0;

            // First pass counts a slot only when both its query and its dataset name are
            // non-empty; a slot with just one of them is neither counted nor run.
            for (int i = 1; i <= queryCount; i++)
            {
                paddedIndex = i.ToString().PadLeft(padValue, '0');
                queryInput = request.Inputs[paddedIndex + " SQL Query"].AsString();
                dataSetNameInput = request.Inputs[paddedIndex + " SQL Dataset Name"].AsString();
                if ((queryInput.Length > 0) && (dataSetNameInput.Length > 0))
                {
                    validQueryCount = validQueryCount + 1;
                }
            }

            // Runs the slots that were counted, in order: filled slots 1, 2 and 4 run 1, 2 and 4.
            for (int j = 1; j <= queryCount; j++)
            {
                paddedIndex = j.ToString().PadLeft(padValue, '0');
                // Same condition as the counting pass, so the published count equals the number of
                // slots actually run.
                if ((request.Inputs[paddedIndex + " SQL Query"].AsString().Length == 0) || (request.Inputs[paddedIndex + " SQL Dataset Name"].AsString().Length == 0))
                {
                    continue;
                }
                string xmlOutputPath;
                if (xmlFileOutput == true)
                {
                    xmlOutputPath = paddedIndex + " XML Output File";
                    // When file output is on, an empty file input in an otherwise filled slot
                    // makes the FileInfo constructor throw ArgumentException.
                    System.IO.FileInfo x = new System.IO.FileInfo(request.Inputs[xmlOutputPath].AsString());
                    
                    // Forces a ".xml" extension: "report" becomes "report.xml", "report.txt"
                    // becomes "report.xml", and "report.xml" is kept. The comparison is
                    // case-sensitive, so "report.XML" also becomes "report.xml".
                    if (x.Extension.Length == 0)
                    {
                        xmlOutputFileName = x.Name + fileExtension;
                    }
                    else if (x.Extension != fileExtension)
                    {
                        xmlOutputFileName = x.Name ;
                        // Extension is non-empty here, so the name contains a dot and LastIndexOf
                        // finds it; only the last extension is replaced, so "a.b.txt" becomes
                        // "a.b.xml".
                        int l = xmlOutputFileName.LastIndexOf(".");
                        xmlOutputFileName = xmlOutputFileName.Substring(0, l);
                        xmlOutputFileName = xmlOutputFileName + fileExtension;
                    }
                    else
                    {
                        xmlOutputFileName = x.Name ;
                    }
                    // Directory with a trailing backslash; the adjusted name is then appended, so
                    // the file written can differ from the one picked in the input.
                    xmlOutputFilePath = x.DirectoryName.ToString() + "\\";
                    xmlOutputFileNamePath = xmlOutputFilePath + xmlOutputFileName;
                }
                else
                {
                    // Sentinel that tells ExecuteSQLforXML not to write a file.
                    xmlOutputFileNamePath = "false";
                }
                
                sqlQueryText = request.Inputs[paddedIndex + " SQL Query"].AsString();
                dataSetName = request.Inputs[paddedIndex + " SQL Dataset Name"].AsString();

                // A new instance per query, because ExecuteSQL keeps its connection in fields.
                ExecuteSQL es = new ExecuteSQL();
                // Returns the XML text whether or not a file was written; SQL or file errors are
                // rethrown and stop Execute before anything is published.
                xmlReturn = es.ExecuteSQLforXML(sqlQueryText, dataSetName, xmlOutputFileNamePath, sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                // Keys carry the slot prefix, so each is added once per run.
                output.Add(paddedIndex + " SQL Query", sqlQueryText);
                output.Add(paddedIndex + " SQL Dataset Name", dataSetName);
                output.Add(paddedIndex + " XML Output", xmlReturn);
                
                if (xmlFileOutput == true)
                {
                    // These three values are set in this iteration only when the flag is on, the
                    // same condition as this block.
                    output.Add(paddedIndex + " XML Output Name", xmlOutputFileName);
                    output.Add(paddedIndex + " XML Output Path", xmlOutputFilePath);
                    output.Add(paddedIndex + " XML Output Name and Path", xmlOutputFileNamePath);
                }
            }

            // Summary values are added after the loop, so they are published only if every query
            // succeeded.
            output.Add("SQL Server", sqlServer);
            output.Add("SQL Database", sqlDB);
            output.Add("Trusted Connection", sqlTrustedConnection);
            output.Add("SQL User ID", sqlUserID);
            output.Add("SQL Query and XML Output Count", validQueryCount);

            // Outputs declared for skipped slots receive no value.
            response.Publish(output);
        }
        #endregion
    }
    #endregion
}
