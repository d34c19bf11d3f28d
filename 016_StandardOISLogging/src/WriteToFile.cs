/*
 * Formats one semicolon-delimited log row into a single text line and appends it to a file, and
 * finds the 32-bit Program Files folder used for the default log path.
 */
using System;
using System.IO;


using Pellelix.QuickIntegrationKit;

namespace StandardOISLogging
{
    class WriteToFile
    {
        /// <summary>
        /// Expects at least 13 fields: 0 ID, 3 timestamp, 5 status, 6 stage, 7 policy name, 8 job
        /// ID and 9 to 12 custom fields. A shorter row throws IndexOutOfRangeException, and an
        /// unparsable field 3 throws FormatException.
        /// </summary>
        public void writeToFile(FileInfo standardOISLogFile, string logData)
        {
            try
            {
                string oisLogID = "";
                DateTime dt;
                string status = "", stage = "", policyName = "", jobID = "", customField01 = "", customField02 = "", customField03 = "", customField04 = "";

                // An empty row writes nothing. The file is opened only once the row has parsed,
                // so a row that fails to parse leaves no file open.
                if (logData.Length > 0)
                {
                    string[] logs = logData.Split(';');
                    oisLogID = logs[0];
                    dt = DateTime.Parse(logs[3]);
                    status = logs[5];
                    stage = logs[6];
                    policyName = logs[7];
                    jobID = logs[8];
                    customField01 = logs[9];
                    customField02 = logs[10];
                    customField03 = logs[11];
                    customField04 = logs[12];

                    //Create singular line for writing
                    StreamWriter sw = File.AppendText(standardOISLogFile.FullName);
                    // File.AppendText creates the file if it is missing. dt.ToString() uses the
                    // current culture, and fields are joined by two spaces, as in "  Status:3 -
                    // Failure  Stage:".
                    sw.WriteLine(dt.ToString() + "  Status:" + status + "  Stage:" + stage + "  Policy Name:" + policyName + "  JobID:" + jobID + "  OISLoggingID:" + oisLogID + "  " + customField01 + "  " + customField02 + "  " + customField03 + "  " + customField04);

                    sw.Close();
                }
            }
            catch
            {
                throw;
            }
        }

        public string ProgramFilesx86()
        {
            // A 64-bit process, where IntPtr.Size is 8, or a 32-bit process under WOW64, which
            // sets PROCESSOR_ARCHITEW6432, is running on 64-bit Windows, where the x86 folder is
            // separate. Otherwise ProgramFiles is already the 32-bit folder.
            if (8 == IntPtr.Size || (!String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432"))))
            {
                return Environment.GetEnvironmentVariable("ProgramFiles(x86)");
            }

            return Environment.GetEnvironmentVariable("ProgramFiles");
        }
    }
}
