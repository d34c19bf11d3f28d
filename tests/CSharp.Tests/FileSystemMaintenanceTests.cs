/*
 * Each test builds a fresh folder tree, runs "File System Maintenance" with numbered directory
 * slots and an age filter, and compares the sorted "Results - Path" values with expected
 * lowercased Windows-style paths. The constructor creates four files and two output
 * subdirectories, then backdates one file and one subdirectory by 40 days so the age filters split
 * them. Dispose deletes the whole tree after each test.
 */
using System;
using System.IO;
using System.Linq;
using HostRunner;
using Xunit;

namespace CSharp.Tests
{
    /// <summary>Runs in the admin-share stand-in that test.sh sets up (stubs/AdminShares, servers localhost and fs-01).</summary>
    public class FileSystemMaintenanceTests : IDisposable
    {
        /// <summary>
        /// The random eight-character suffix keeps runs from sharing or reusing a folder.
        /// </summary>
        readonly string name = "FsmTest" + Guid.NewGuid().ToString("N").Substring(0, 8);
        /// <summary>
        /// Local path behind C:\&lt;name&gt; on the c$ share of localhost; the activity is given
        /// C:\ paths, and checks on disk go through this path.
        /// </summary>
        string Linux { get { return "/localhost/c$/" + name; } }

        public FileSystemMaintenanceTests()
        {
            foreach (var file in new[] { "logs/a.log", "logs/b.txt", "logs/old.log", "data/c.log" })
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Linux + "/" + file));
                File.WriteAllText(Linux + "/" + file, "x");
            }
            Directory.CreateDirectory(Linux + "/out/new");
            Directory.CreateDirectory(Linux + "/out/old");
            // Forty days back puts old.log and out/old past the 30-day cutoff of the delete test
            // and outside the 2-day "is less than" window of the gap test.
            File.SetLastWriteTime(Linux + "/logs/old.log", DateTime.Now.AddDays(-40));
            Directory.SetLastWriteTime(Linux + "/out/old", DateTime.Now.AddDays(-40));
        }

        public void Dispose() { Directory.Delete(Linux, true); }

        static HostResult Run(params string[] arguments)
        {
            return Host.Invoke(typeof(FileSystemMaintenance.FileSystemMaintenance).Assembly, "File System Maintenance", arguments);
        }

        static string[] Paths(HostResult result)
        {
            // Sorting makes the comparison independent of the order in which the activity
            // enumerates files.
            return result.Rows.SelectMany(r => r).Where(p => p.Key == "Results - Path").Select(p => (string)p.Value).OrderBy(p => p).ToArray();
        }

        [Fact]
        public void ReportListsFilesByTypeAndKeepsThem()
        {
            var result = Run("Age Retention Filter=(no age filter)", "Age Retention Days=0",
                "File Directory 01=C:\\" + name + "\\logs", "File Directory 01 File Type Filter=*.log");
            // With no age filter only the *.log type applies, so b.txt is left out, and report
            // mode leaves old.log on disk.
            Assert.Equal(new[] { "c:\\" + name + "\\logs\\a.log", "c:\\" + name + "\\logs\\old.log" }, Paths(result));
            Assert.Equal("\\\\localhost\\c$\\" + name + "\\logs\\", result["File Directory 01 UNC Path"]);
            Assert.True(File.Exists(Linux + "/logs/old.log"));
        }

        [Fact]
        public void DeleteOnRemoteServerTakesOnlyOlderFilesAndSubdirectories()
        {
            // Only entries older than 30 days go, from the files of slot 01 and the subdirectories
            // of slot 01; the deletions are checked through the same local tree.
            var result = Run("Mode=Delete", "Remote Server=true", "Remote Server Name=fs-01", "Age Retention Filter=is more than", "Age Retention Days=30",
                "File Directory 01=C:\\" + name + "\\logs", "File Directory 01 File Type Filter=*.*", "Subdirectory Directory 01=C:\\" + name + "\\out");
            Assert.Equal(new[] { "c:\\" + name + "\\logs\\old.log", "c:\\" + name + "\\out\\old" }, Paths(result));
            Assert.False(File.Exists(Linux + "/logs/old.log") || Directory.Exists(Linux + "/out/old"));
            Assert.True(File.Exists(Linux + "/logs/a.log") && Directory.Exists(Linux + "/out/new"));
        }

        [Fact]
        public void EmptyFieldBetweenFilledOnesIsSkipped()
        {
            // File Directory 02 and Subdirectory Directory 01 are empty, yet later filled slots
            // still run: *.txt gives b.txt, *.log in data gives c.log, and only out/new is newer
            // than 2 days.
            var result = Run("Age Retention Filter=is less than", "Age Retention Days=2",
                "File Directory 01=C:\\" + name + "\\logs", "File Directory 01 File Type Filter=*.txt",
                "File Directory 03=C:\\" + name + "\\data", "File Directory 03 File Type Filter=*.log",
                "Subdirectory Directory 02=C:\\" + name + "\\out");
            Assert.Equal(new[] { "c:\\" + name + "\\data\\c.log", "c:\\" + name + "\\logs\\b.txt", "c:\\" + name + "\\out\\new" }, Paths(result));
        }
    }
}
