/*
 * Drives the "Execute PS Script" activity through Host.Invoke with a fixed connection block, then
 * reads published data back in two ways: single values by indexer, or every value of one key
 * across all result rows. The three facts cover numbered script slots with their result counts and
 * the account string, Write-Host capture joined into one line, and a failed connection raised as
 * an exception.
 */
using System;
using System.Linq;
using HostRunner;
using QIK.ExecutePS;
using Xunit;

namespace CSharp.Tests
{
    public class ExecutePSTests
    {
        static HostResult Run(string hostName, params string[] arguments)
        {
            // Connection settings go first, so each test passes only its script slots and options
            // after them.
            var connection = new[] { "Host Name=" + hostName, "Domain Name=CORP", "User Name=ops", "Password=secret" };
            return Host.Invoke(typeof(ExecutePSScript).Assembly, "Execute PS Script", connection.Concat(arguments).ToArray());
        }

        static object[] Rows(HostResult result, string name)
        {
            // Flattens all rows and keeps every value published under the given name, in row
            // order, so a script emitting two objects yields two entries.
            return result.Rows.SelectMany(row => row).Where(p => p.Key == name).Select(p => p.Value).ToArray();
        }

        [Fact]
        public void ScriptsOneToFive()
        {
            var result = Run("localhost", "PS Script 01='a'; 'b'", "Authentication Method=Kerberos", "PS Script 02=2", "PS Script 03=3",
                "PS Script 04=4", "PS Script 05=[pscustomobject]@{n=5}");
            Assert.Equal(new object[] { "a", "b" }, Rows(result, "PS Execution 01 Results"));
            Assert.Equal(new object[] { "@{n=5}" }, Rows(result, "PS Execution 05 Results"));
            Assert.Equal(1, result["PS Execution 04 Result Count"]);
            // Account is the domain and user name joined by a backslash, here CORP and ops.
            Assert.Equal("CORP\\ops", result["Account"]);
        }

        [Fact]
        public void WriteHostWithSeveralArguments()
        {
            var result = Run("127.0.0.1", "PS Script 01=Write-Host \"a\" \"b\"", "Include Write-Host Script 01 Data Output=true");
            // The two Write-Host arguments come back as one result joined by a space, while the
            // result count for the slot stays 0.
            Assert.Equal(new object[] { "a b" }, Rows(result, "PS Execution 01 Results (with Write-Host)"));
            Assert.Equal(0, result["PS Execution 01 Result Count"]);
        }

        [Fact]
        public void WrongHost()
        {
            var e = Assert.Throws<InvalidOperationException>(() => Run("no-such-host.invalid", "PS Script 01='a'"));
            Assert.StartsWith("Connecting to remote server no-such-host.invalid failed", e.Message);
        }
    }
}
