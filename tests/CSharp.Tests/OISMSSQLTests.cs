/*
 * Runs the MSSQL activities from one assembly against a SQL Server database. Each test puts either
 * a SQL-login block or a server-and-database-only block of settings ahead of its own arguments.
 * The facts cover connection tests, deploying script files, turning query results into XML text or
 * files, and reading and updating a variable. The variable is chosen either by a name;path;GUID
 * string or by GUID alone. Temp writes script files under unique names.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using HostRunner;
using OISMSSQL;
using Xunit;

namespace CSharp.Tests
{
    /// <summary>Runs against the SQL Server stand-in that test.sh starts (stubs/SqlServer, database Pellelix).</summary>
    public class OISMSSQLTests
    {
        /// <summary>
        /// Five settings; WrongPasswordFails keeps the first four and appends its own password.
        /// </summary>
        static readonly string[] SqlLogin = { "SQL Server Name=127.0.0.1", "SQL Server Database=Pellelix", "SQL Trusted Connection=false", "SQL User ID=pellelix", "SQL Password=Pellelix1!" };
        /// <summary>
        /// Only server and database are given; these are the trusted-connection runs.
        /// </summary>
        static readonly string[] Trusted = { "SQL Server Name=127.0.0.1", "SQL Server Database=Pellelix" };

        static HostResult Run(string activity, string[] settings, params string[] arguments)
        {
            return Host.Invoke(typeof(MSSQLConnectionSettings).Assembly, activity, settings.Concat(arguments).ToArray());
        }

        static string Temp(string name, string text)
        {
            // The GUID prefix makes the name unique, and the suffix keeps the extension, for
            // example "<guid>a.sql".
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + name);
            File.WriteAllText(path, text);
            return path;
        }

        [Fact]
        public void TestConnectionWithSqlLoginAndTrusted()
        {
            Assert.Equal("SQL Connection Successful", Run("Test MSSQL Connection", SqlLogin)["Connection Test Results"]);
            Assert.Equal("SQL Connection Successful", Run("Test MSSQL Connection", Trusted)["Connection Test Results"]);
        }

        [Fact]
        public void WrongPasswordFails()
        {
            // Take(4) drops the correct password, so the wrong one is the only one sent.
            Assert.Throws<SqlException>(() => Run("Test MSSQL Connection", SqlLogin.Take(4).ToArray(), "SQL Password=wrong"));
        }

        [Fact]
        public void DeployRunsFilledSlotsAcrossAGap()
        {
            string create = Temp("a.sql", "DROP TABLE IF EXISTS DeployCheck;\nCREATE TABLE [dbo].[DeployCheck] ([Id] INT PRIMARY KEY, [Name] NVARCHAR(50));\n");
            string insert = Temp("b.sql", "INSERT INTO DeployCheck VALUES (1, N'one'), (2, N'two');\n");
            // Slot 02 is left empty under a count of 3. The published SQL Script Count is 2, only
            // the filled slots.
            var result = Run("Deploy MSSQL Scripts", SqlLogin, "SQL Script Count=3", "SQL Script 01=" + create, "SQL Script 03=" + insert);
            // A script with DROP and CREATE reports that pair; the insert script reports 2 rows
            // affected.
            Assert.Equal("Script Execution Complete :: Drop/Create Successful", result["SQL Script 01 Results"]);
            Assert.Equal("Script Execution Complete :: Rows Affected: 2", result["SQL Script 03 Results"]);
            Assert.Equal(2, result["SQL Script Count"]);
        }

        [Fact]
        public void GenerateXmlRunsFilledSlotsAcrossAGap()
        {
            var result = Run("Generate XML from MSSQL", Trusted, "XML Output Count=3",
                "01 SQL Query=SELECT [Name] FROM dbo.FOLDERS WHERE Deleted = 0 ORDER BY Name", "01 SQL Dataset Name=Folders",
                "03 SQL Query=SELECT Name FROM POLICIES WHERE Deleted IS NOT NULL", "03 SQL Dataset Name=Deleted");
            // Carriage returns are removed so the check holds for either line-ending style.
            Assert.Equal("<Folders>\n  <Table>\n    <Name>Maintenance</Name>\n  </Table>\n  <Table>\n    <Name>Operations</Name>\n  </Table>\n</Folders>", ((string)result["01 XML Output"]).Replace("\r", ""));
            Assert.Contains("<Name>Retired Policy</Name>", (string)result["03 XML Output"]);
            // Again only 2 of the 3 slots were filled.
            Assert.Equal(2, result["SQL Query and XML Output Count"]);
        }

        [Fact]
        public void GenerateXmlWritesTheFileAsXml()
        {
            string file = Temp("out.txt", "");
            var result = Run("Generate XML from MSSQL", SqlLogin, "XML File Output=true", "XML Output Count=2", "01 XML Output File=" + file,
                "01 SQL Query=SELECT Value, Type FROM CUSTOM_START_PARAMETERS ORDER BY Value", "01 SQL Dataset Name=Parameters");
            // The activity writes beside the given file with the extension changed to .xml and
            // publishes only the file name.
            string written = Path.ChangeExtension(file, ".xml");
            Assert.Equal(Path.GetFileName(written), result["01 XML Output Name"]);
            Assert.Contains("<Value>ServerName</Value>", File.ReadAllText(written));
        }

        [Fact]
        public void GetOISVariableInfoByChooser()
        {
            // The chooser is name;path;GUID. The published info echoes it with the GUID uppercased
            // and the value appended.
            var result = Run("Get OIS Variable Info", Trusted, @"Variable Chooser=LogFolder;\Variables\Logging;6a1e2b55-3f1c-4c1b-9d5e-1b2c3d4e5f60");
            Assert.Equal(@"LogFolder;\Variables\Logging;6A1E2B55-3F1C-4C1B-9D5E-1B2C3D4E5F60;C:\Logs", result["Variable Info (delimited by semicolon)"]);
            Assert.Equal(@"C:\Logs", result["Variable Value"]);
        }

        [Fact]
        public void UpdateOISVariableValueByChooserThenByGuid()
        {
            // A fresh value lets the second run prove the first one wrote it, through Old Variable
            // Value.
            string value = Guid.NewGuid().ToString("N");
            var first = Run("Update OIS Variable Value", SqlLogin, @"Variable Chooser=RetryCount;\Variables\Settings;7b2f3c66-4a2d-4d2c-8e6f-2c3d4e5f6071", "New Variable Value=" + value);
            Assert.Equal("RetryCount", first["Variable Name"]);
            // With the chooser turned off and emptied, the same variable is found by its GUID
            // alone.
            var second = Run("Update OIS Variable Value", SqlLogin, "Use Variable Chooser=false", "Variable Chooser=", "Variable GUID=7B2F3C66-4A2D-4D2C-8E6F-2C3D4E5F6071", "New Variable Value=3");
            Assert.Equal(value, second["Old Variable Value"]);
            Assert.Equal(@"\Variables\Settings", second["Variable Path"]);
        }
    }
}
