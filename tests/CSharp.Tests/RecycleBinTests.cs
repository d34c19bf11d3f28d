/*
 * Runs the SQL that the recycle-bin program sends, taken from its assembly's settings and embedded
 * resources, directly against a SQL Server database with Windows authentication. Setting reads a
 * named property of the settings class's Default instance by reflection. Run opens a connection
 * per call and returns the last column of every row, uppercased. Create and Execute make the
 * delete and restore procedures when they are missing and call one with a policy Guid. Policy
 * inserts test rows flagged deleted or not.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using Xunit;

namespace CSharp.Tests
{
    // 015 is a WPF program, which Mono cannot run: these run its own SQL (the SQLQuery setting and the
    // embedded procedure bodies) on the SQL Server stand-in as its Refresh, Create Stored Procedures,
    // Restore and Delete buttons send it, with its default settings and Windows authentication.
    public class RecycleBinTests
    {
        /// <summary>
        /// Loaded by name, so the program's assembly must be resolvable from the test's load path.
        /// </summary>
        static readonly Assembly App = Assembly.Load("RecycleBinPellelix");

        static string Setting(string name)
        {
            Type settings = App.GetType("RecycleBinPellelix.Properties.Settings");
            // Default is a static property, hence GetValue(null); Convert.ToString turns any
            // setting type into text.
            return Convert.ToString(settings.GetProperty(name).GetValue(settings.GetProperty("Default").GetValue(null)));
        }

        static List<string> Run(string sql, CommandType type, params object[] nameValues)
        {
            var column = new List<string>();
            using (var conn = new SqlConnection("Data Source=" + Setting("ServerName") + ";Initial Catalog=" + Setting("DBName") + ";Integrated Security=SSPI"))
            using (var cmd = new SqlCommand(sql, conn) { CommandType = type })
            {
                conn.Open();
                // nameValues alternate name and value, for example "@id", id, so it must hold an
                // even count.
                for (int i = 0; i < nameValues.Length; i += 2) cmd.Parameters.AddWithValue((string)nameValues[i], nameValues[i + 1]);
                using (var dr = cmd.ExecuteReader())
                    while (dr.Read()) column.Add(Convert.ToString(dr[dr.FieldCount - 1]).ToUpper());
            }
            return column;
        }

        // As CreateSP: made only when object_definition finds nothing, the body wrapped in CREATE PROC.
        static void Create(string proc, string file)
        {
            // A missing procedure's definition is NULL, which Convert.ToString makes ""; any other
            // text means the procedure exists and nothing is created.
            if (Run("SELECT SP=object_definition(object_id(@procName))", CommandType.Text, "@procName", "dbo." + proc)[0] != "") return;
            string body = new StreamReader(App.GetManifestResourceStream("RecycleBinPellelix." + file)).ReadToEnd();
            // The procedure takes one nvarchar(100) parameter named by ProcStoreParameter, and the
            // resource body goes between BEGIN and END.
            Run("CREATE PROC [dbo].[" + proc + "] @" + Setting("ProcStoreParameter") + " nvarchar(100) AS BEGIN " + body + " END ", CommandType.Text);
        }

        // As ExecuteProc (there asynchronous): the procedure with the selected policy's Guid.
        static void Execute(string proc, Guid policy)
        {
            Create(Setting("ProcStoreName"), "sp_deletepolicy.txt");
            Create(Setting("ProcStoreNameRestore"), "sp_restorepolicy.txt");
            // proc names a setting, for example "ProcStoreName", which resolves to the procedure
            // name; the Guid is passed under the ProcStoreParameter name.
            Run(Setting(proc), CommandType.StoredProcedure, Setting("ProcStoreParameter"), policy);
        }

        static Guid Policy(bool deleted)
        {
            Guid id = Guid.NewGuid();
            // ParentID is a fresh Guid; Deleted holds the current time for a flagged policy and
            // NULL otherwise.
            Run("INSERT INTO POLICIES (UniqueID, ParentID, Name, Deleted) VALUES (@id, @parent, @name, @deleted)", CommandType.Text,
                "@id", id.ToString(), "@parent", Guid.NewGuid().ToString(), "@name", "Recycle | test",
                "@deleted", deleted ? (object)DateTime.Now : DBNull.Value);
            return id;
        }

        static List<string> Policies(Guid id)
        {
            return Run("SELECT UniqueID FROM POLICIES WHERE UniqueID = @id", CommandType.Text, "@id", id.ToString());
        }

        [Fact]
        public void CreateStoredProceduresMakesBoth()
        {
            // Dropping both first forces Create to build them instead of skipping existing ones.
            foreach (string proc in new[] { Setting("ProcStoreName"), Setting("ProcStoreNameRestore") })
                Run("DROP PROCEDURE IF EXISTS [dbo].[" + proc + "]", CommandType.Text);
            Create(Setting("ProcStoreName"), "sp_deletepolicy.txt");
            Create(Setting("ProcStoreNameRestore"), "sp_restorepolicy.txt");
            foreach (string proc in new[] { Setting("ProcStoreName"), Setting("ProcStoreNameRestore") })
                Assert.NotEqual("", Run("SELECT SP=object_definition(object_id(@procName))", CommandType.Text, "@procName", "dbo." + proc)[0]);
        }

        [Fact]
        public void RestoreTakesThePolicyOffTheList()
        {
            Guid id = Policy(true);
            // Before the restore, the program's list query includes the flagged policy.
            Assert.Contains(id.ToString().ToUpper(), Run(Setting("SQLQuery"), CommandType.Text));
            Execute("ProcStoreNameRestore", id);
            Assert.DoesNotContain(id.ToString().ToUpper(), Run(Setting("SQLQuery"), CommandType.Text));
            // The restore keeps the row but takes it off the list, so the test removes it itself
            // afterwards.
            Assert.Single(Policies(id));
            Run("DELETE FROM POLICIES WHERE UniqueID = @id", CommandType.Text, "@id", id.ToString());
        }

        [Fact]
        public void DeleteRemovesOnlyAFlaggedPolicyWithItsObjects()
        {
            Guid flagged = Policy(true), kept = Policy(false), item = Guid.NewGuid();
            // An object parented to the flagged policy shows whether the delete reaches child
            // objects.
            Run("INSERT INTO OBJECTS (UniqueID, ParentID, ObjectType, Name) VALUES (@id, @parent, @type, 'Custom Start')", CommandType.Text,
                "@id", item.ToString(), "@parent", flagged.ToString(), "@type", Guid.NewGuid().ToString());
            Execute("ProcStoreName", flagged);
            // The unflagged policy goes through the same delete call and must survive it.
            Execute("ProcStoreName", kept);
            Assert.Empty(Policies(flagged));
            Assert.Empty(Run("SELECT UniqueID FROM OBJECTS WHERE ParentID = @id", CommandType.Text, "@id", flagged.ToString()));
            Assert.Single(Policies(kept));
            Run("DELETE FROM POLICIES WHERE UniqueID = @id", CommandType.Text, "@id", kept.ToString());
        }
    }
}
