/*
 * Runs the logging activities against a SQL Server database with trusted settings: Start, Success,
 * Warning, Failure, End, Restart, Get Log Data and Test MSSQL Connection. Each test instance gets
 * a fresh log folder. Start returns an OISLoggingID that later calls pass back, and each call
 * writes a status line into a per-entry file named PSLogs.<timestamp>.<id>.log, which Log reads.
 * The last test swaps in procedures that return two rows to see which row the file path and log
 * lines follow.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using HostRunner;
using StandardOISLogging;
using Xunit;

namespace CSharp.Tests
{
    /// <summary>Runs against the SQL Server stand-in that test.sh starts (stubs/SqlServer, database Pellelix with 016's sql/ schema).</summary>
    public class StandardOISLoggingTests
    {
        static readonly string[] Trusted = { "SQL Server Name=127.0.0.1", "SQL Server Database=Pellelix" };
        /// <summary>
        /// xUnit creates a new instance per test, so each test gets its own folder.
        /// </summary>
        readonly string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "PSLogs" + Guid.NewGuid().ToString("N"))).FullName;

        static HostResult Run(string activity, params string[] arguments)
        {
            return Host.Invoke(typeof(StartLog).Assembly, activity, Trusted.Concat(arguments).ToArray());
        }

        static string Field(HostResult result, string name, int row = 0)
        {
            // Last is used because a row can carry the same key more than once, and the last
            // occurrence is the one checked.
            return Convert.ToString(result.Rows[row].Last(p => p.Key == name).Value);
        }

        string Start()
        {
            // Starts an entry for policy Nightly at stage Begin and returns its ID as text.
            return Field(Run("Start", "Standard OIS Logging Output File Path=" + folder, "Policy Name=Nightly", "Stage=Begin"), "Results - OISLoggingID");
        }

        /// <summary>
        /// Single requires exactly one file for the id in the folder; the wildcard covers the
        /// timestamp part.
        /// </summary>
        string Log(string id) { return File.ReadAllText(Directory.GetFiles(folder, "PSLogs.*." + id + ".log").Single()); }

        [Fact]
        public void StartWritesTheEntryAndItsFile()
        {
            var result = Run("Start", "Standard OIS Logging Output File Path=" + folder, "Policy Name=Nightly", "Stage=Begin", "Job ID=J1");
            Assert.Equal("0 - Start", Field(result, "Results - Status"));
            // Fields in the log line are separated by two spaces.
            Assert.Contains("Status:0 - Start  Stage:Begin  Policy Name:Nightly  JobID:J1", File.ReadAllText((string)result["Standard OIS Logging Output File Path"]));
        }

        [Fact]
        public void SuccessWithoutFileOutput()
        {
            var result = Run("Success", "File System Output Enabled=false", "OISLoggingID=" + Start(), "Stage=Copy");
            Assert.Equal("1 - Success", Field(result, "Results - Status"));
            Assert.Equal("Copy", Field(result, "Results - Stage"));
            // With file output disabled, the path is published as null.
            Assert.Null(result["Standard OIS Logging Output File Path"]);
        }

        [Fact]
        public void WarningMarksRestart()
        {
            var result = Run("Warning", "Standard OIS Logging Output File Path=" + folder, "OISLoggingID=" + Start(), "Policy Requires Restart=true");
            Assert.Equal("2 - Warning", Field(result, "Results - Status"));
            // The restart flag is published as the text "True".
            Assert.Equal("True", Field(result, "Results - Requires_Restart"));
        }

        [Fact]
        public void FailureThenRestartListsTheEntry()
        {
            string id = Start();
            Assert.Equal("3 - Failure", Field(Run("Failure", "Standard OIS Logging Output File Path=" + folder, "OISLoggingID=" + id), "Results - Status"));
            // Restart picks entries through a filter on Results - OISLoggingID, here the one just
            // failed, and marks its log with status 5.
            var restart = Run("Restart", "Standard OIS Logging Output File Path=" + folder, "filter:Results - OISLoggingID:Equal=" + id);
            Assert.Equal(1, restart["Log Restart Policy Count"]);
            Assert.Contains("Status:5 - Restarting", Log(id));
        }

        [Fact]
        public void EntryCarriedFromStartToEndAndReadBack()
        {
            string id = Start();
            Run("End", "Standard OIS Logging Output File Path=" + folder, "OISLoggingID=" + id, "Custom Field 04=done");
            var result = Run("Get Log Data", "Standard OIS Logging Output File Directory=" + folder, "filter:Results - OISLoggingID:Equal=" + id);
            Assert.Equal(1, result["Log Count"]);
            Assert.Equal("4 - Completed", Field(result, "Results - Status"));
            Assert.Equal("done", Field(result, "Results - Custom_Field_04"));
            // End stamps an end time, so the value is no longer DateTime.MinValue.
            Assert.NotEqual(DateTime.MinValue, result.Rows[0].Last(p => p.Key == "Results - End_DateTime").Value);
            string[] lines = Log(id).Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            // There are three lines: Start, End, and the Get Log Data read, which records status 6
            // followed by the entry's current status.
            Assert.Equal(3, lines.Length);
            Assert.Contains("Status:6 - Retrieving Log Data  4 - Completed", lines[2]);
        }

        [Fact]
        public void TestConnectionAndWrongServer()
        {
            Assert.Equal("SQL Connection Successful", Run("Test MSSQL Connection")["Connection Test Results"]);
            // Invoked directly rather than through Run, so the bad server name is the only server
            // setting sent.
            Assert.Throws<SqlException>(() => Host.Invoke(typeof(StartLog).Assembly, "Test MSSQL Connection", "SQL Server Name=no-such-server", "SQL Server Database=Pellelix"));
        }

        [Fact]
        public void SecondRowDoesNotFailTheStartOrTheWarning()
        {
            using (var connection = new SqlConnection("Server=127.0.0.1;Database=Pellelix;Integrated Security=SSPI"))
            {
                connection.Open();
                // A separate database keeps these two-row procedures away from the ones the other
                // tests use.
                new SqlCommand("CREATE DATABASE IF NOT EXISTS PellelixTwoRows", connection).ExecuteNonQuery();
                connection.ChangeDatabase("PellelixTwoRows");
                // Each procedure returns rows 901 and 902 as one semicolon-joined string: id,
                // restart flag, start and end times, an empty field, then status, stage and policy
                // name, with the rest empty.
                new SqlCommand("CREATE OR REPLACE PROCEDURE sp_STANDARD_OIS_LOGGING_Insert(Status VARCHAR(50), Stage VARCHAR(50), PolicyName VARCHAR(200), JobID VARCHAR(400), CustomField01 VARCHAR(400), CustomField02 VARCHAR(400), CustomField03 VARCHAR(400), CustomField04 VARCHAR(400)) "
                    + "SELECT CONCAT_WS(';', n, 0, '2024-01-05 10:00:00', '2024-01-05 10:00:00', '', Status, Stage, PolicyName, '', '', '', '', '') FROM (SELECT 901 AS n UNION SELECT 902) t ORDER BY n", connection).ExecuteNonQuery();
                new SqlCommand("CREATE OR REPLACE PROCEDURE sp_STANDARD_OIS_LOGGING_Update(OISLoggingID INT, Status VARCHAR(50), Stage VARCHAR(50), PolicyName VARCHAR(200), JobID VARCHAR(400), CustomField01 VARCHAR(400), CustomField02 VARCHAR(400), CustomField03 VARCHAR(400), CustomField04 VARCHAR(400), RequiresRestart BOOLEAN, `End` BOOLEAN) "
                    + "SELECT CONCAT_WS(';', n, RequiresRestart, '2024-01-05 10:00:00', '2024-01-05 11:00:00', '', Status, 'Begin', 'Nightly', '', '', '', '', '') FROM (SELECT 901 AS n UNION SELECT 902) t ORDER BY n", connection).ExecuteNonQuery();
            }
            var result = Host.Invoke(typeof(StartLog).Assembly, "Start", "SQL Server Name=127.0.0.1", "SQL Server Database=PellelixTwoRows",
                "Standard OIS Logging Output File Path=" + folder, "Policy Name=Nightly", "Stage=Begin");
            // Both returned rows are published.
            Assert.Equal(2, result.Rows.Count);
            // The published path follows the last row, 902, built from the folder, the start-time
            // digits and the id.
            Assert.Equal(folder + @"\PSLogs.20240105100000.902.log", result["Standard OIS Logging Output File Path"]);
            // A file is still written for 901, so each row gets its own log.
            Assert.Contains("OISLoggingID:901", Log("901"));
            var warning = Host.Invoke(typeof(StartLog).Assembly, "Warning", "SQL Server Name=127.0.0.1", "SQL Server Database=PellelixTwoRows",
                "Standard OIS Logging Output File Path=" + folder, "OISLoggingID=901", "Policy Requires Restart=true");
            Assert.Equal(2, warning.Rows.Count);
            // The update procedure returns both rows, so the Warning also reaches 902's file
            // although only 901 was passed.
            Assert.Contains("Status:2 - Warning", Log("902"));
        }
    }
}
