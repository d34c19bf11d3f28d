/*
 * Starts a copy of sleep under a random name, so a WMI query for that process name matches only
 * this process, then runs "Multi-Server WMI Query" against two server names. Three modes are
 * tested: a raw query, process info with credentials, and process counting. Rows are read either
 * by position, one per server and property, or as a column of one key across rows. Dispose kills
 * the process and removes the copy.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using HostRunner;
using Xunit;

namespace CSharp.Tests
{
    /// <summary>Each server is this machine (stubs/System.Management); a copy of sleep under a name of its own is the process counted.</summary>
    public class MultiServerWMIQueryTests : IDisposable
    {
        /// <summary>
        /// The random suffix makes the process name unique, which is why each server's count is
        /// expected to be 1.
        /// </summary>
        readonly string probe = "wmiprobe" + Guid.NewGuid().ToString("N").Substring(0, 6);
        readonly Process process;

        public MultiServerWMIQueryTests()
        {
            File.Copy("/bin/sleep", Path.Combine(Path.GetTempPath(), probe));
            // The argument 60 keeps the process alive for a minute, long enough for a test to
            // finish.
            process = Process.Start(Path.Combine(Path.GetTempPath(), probe), "60");
        }

        public void Dispose()
        {
            process.Kill();
            process.WaitForExit();
            File.Delete(Path.Combine(Path.GetTempPath(), probe));
        }

        static HostResult Run(params string[] arguments)
        {
            return Host.Invoke(typeof(MultiServerWMIQuery.MultiServerWMI).Assembly, "Multi-Server WMI Query", arguments);
        }

        static object[] Column(HostResult result, string name)
        {
            return result.Rows.SelectMany(r => r).Where(p => p.Key == name).Select(p => p.Value).ToArray();
        }

        [Fact]
        public void WmiQueryResultsGivesEachPropertyPerServer()
        {
            var result = Run("Impersonate=true", "Delimited Server List=srv-a,srv-b", "Delimiter=,",
                "WMI Query=SELECT Name, ProcessId FROM Win32_Process WHERE Name = '" + probe + "'");
            // Two servers times two selected properties gives 4 rows, grouped by server with
            // properties in select order: row 0 is srv-a's Name and row 3 is srv-b's ProcessId.
            Assert.Equal(4, result["Server/Property Count"]);
            Assert.Equal(new object[] { "srv-a", "Name", probe }, result.Rows[0].Select(p => p.Value));
            // Here ProcessId compares as a string, while the Process Info mode publishes the PID
            // as an int.
            Assert.Equal(new object[] { "srv-b", "ProcessId", process.Id.ToString() }, result.Rows[3].Select(p => p.Value));
        }

        [Fact]
        public void ProcessInfoWithCredentialsGivesPidAndOwner()
        {
            var result = Run("Functionality=Process Info", "Impersonate=false", "Username=ops", "Password=secret",
                "Delimited Server List=srv-a;srv-b", "Delimiter=;", "Process Name=" + probe);
            Assert.Equal("ops", result["Username"]);
            // One PID per server; both are this machine's process.
            Assert.Equal(new object[] { process.Id, process.Id }, Column(result, "Results - Info - PID"));
            Assert.Equal(Environment.MachineName + "\\" + Environment.UserName, Column(result, "Results - Info - Process Owner")[0]);
        }

        [Fact]
        public void ProcessCounterKeepsServerNamesWithDashes()
        {
            var result = Run("Functionality=Process Counter", "Impersonate=true", "Delimited Server List=007-web-01,srv-b", "Delimiter=,", "Process Name=" + probe);
            Assert.Equal(new object[] { "007-web-01", "srv-b" }, Column(result, "Results - Count - Server"));
            Assert.Equal(new object[] { 1, 1 }, Column(result, "Results - Count - Process Count"));
            // Both counts are 1 and the listed order is kept; the sorted list is joined with a
            // semicolon although the input delimiter is a comma.
            Assert.Equal("007-web-01;srv-b", result["Sorted-ASC Delimited Server List by Process Count"]);
        }
    }
}
