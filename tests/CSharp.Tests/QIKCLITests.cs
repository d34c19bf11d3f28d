/*
 * Defines small activities on the CLI runtime base classes and invokes them by their
 * PellelixObject names from this assembly, plus New Update List from its own assembly. The
 * activities are a shell command, two program runs, an SSH command and a PowerShell script. Each
 * base takes a command template containing $(Name) placeholders tied to parameters added in the
 * constructor. Published data is pulled from standard output, standard error or PowerShell objects
 * by regex group, pattern match or property read.
 */
using System.IO;
using System.Linq;
using CM07NewUpdateList;
using HostRunner;
using Pellelix.QIK.CLI.Runtime;
using Pellelix.QIK.CLI.Runtime.PowerShell;
using Pellelix.QuickIntegrationKit;
using Xunit;

namespace CSharp.Tests
{
    // Small activities built on 001's CLI runtime bases, as an activity author would write them.
    [PellelixObject("Count Words")]
    public class CountWords : RunCommandBase
    {
        /// <summary>
        /// $(Text) takes the Text argument, and wc -w prints how many words it has.
        /// </summary>
        public CountWords() : base("echo $(Text) | wc -w")
        {
            AddParameter("Text").AsCommandArgument();
            // Group 1 of (\d+) takes the number from standard output, for example "3" for "one two
            // three".
            AddPublishedData(new ExtractGroup("1", "Words", "", "StandardOutput", @"(\d+)"));
            // "." matches any character, so Failed turns True only when something reaches standard
            // error; the test expects "False".
            AddPublishedData(new MatchPattern("2", "Failed", "", "StandardError", "."));
        }
    }

    [PellelixObject("List Folder")]
    public class ListFolder : RunProgramBase
    {
        public ListFolder() : base("/bin/ls", "$(Folder)")
        {
            AddParameter("Folder").AsCommandArgument();
            // Each a.txt or b.txt line of the listing yields its base name, and c.log yields
            // nothing, giving "a" and "b".
            AddPublishedData(new ExtractGroup("1", "Text Files", "", "StandardOutput", @"^(\w+)\.txt$"));
        }
    }

    [PellelixObject("Print Path")]
    public class PrintPath : RunProgramBase
    {
        /// <summary>
        /// The PATH argument is set as an environment variable of the child, and the test expects
        /// it to replace the inherited value.
        /// </summary>
        public PrintPath() : base("/usr/bin/printenv", "PATH") { AddParameter("PATH").AsEnvironmentVariable(); }
    }

    [PellelixObject("Remote Echo")]
    public class RemoteEcho : RunSshCommandBase
    {
        /// <summary>
        /// Only Text is added as a parameter; the test checks just that the output begins with
        /// "hello from ".
        /// </summary>
        public RemoteEcho() : base("echo $(Text) from $(hostname)") { AddParameter("Text").AsCommandArgument(); }
    }

    [PellelixObject("Run Script")]
    public class RunScript : RunPowerShellBase
    {
        public RunScript() : base("$(Script)")
        {
            AddParameter("Script").AsCommandArgument();
            // Reads the Length property of the PowerShell output, "3" for the string 'abc'.
            AddPublishedData(new ReadPowerShellProperty("1", "Length", "", "Length"));
        }
    }

    public class QIKCLITests
    {
        static HostResult Run(string activity, params string[] arguments)
        {
            return Host.Invoke(typeof(QIKCLITests).Assembly, activity, arguments);
        }

        [Fact]
        public void NewUpdateList()
        {
            var result = Host.Invoke(typeof(NewUpdateList).Assembly, "New Update List", "SCCM Server=127.0.0.1", "Site Name=PS1",
                "Username=CORP\\admin", "Password=secret", "Description=May fixes", "UpdateIDs=16777300, 16777301",
                "Article IDs=2267602,958644", "Update list name=May's list");
            // Update IDs and article IDs come back as one space-separated list.
            Assert.Equal("16777300 16777301 2267602 958644", result["_Updates"]);
            Assert.Equal("May's list", result["_LocalizedDisplayName"]);
            // The WMI path starts with the site's namespace and ends in the published CI_ID.
            Assert.StartsWith("\\\\127.0.0.1\\root\\sms\\site_PS1:SMS_AuthorizationList.CI_ID=" + result["_CI_ID"], (string)result["_WMIPath"]);
        }

        [Fact]
        public void PowerShellNullOutputIsAnEmptyResult()
        {
            var result = Run("Run Script", "Script=$null; 'abc'");
            // The $null output becomes an empty-string result ahead of "abc".
            Assert.Equal(new object[] { "", "abc" }, result.All("Result"));
            Assert.Equal("3", result["Length"]);
        }

        [Fact]
        public void CommandThroughComspec()
        {
            var result = Run("Count Words", "Text=one two three");
            Assert.Equal("3", result["Words"]);
            Assert.Equal("False", result["Failed"]);
        }

        [Fact]
        public void EnvironmentVariableReplacesAnInheritedOne()
        {
            Assert.Equal("/opt/tools", ((string)Run("Print Path", "PATH=/opt/tools")["Standard Output"]).Trim());
        }

        [Fact]
        public void ProgramWithSeveralMatches()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            foreach (var name in new[] { "a.txt", "b.txt", "c.log" }) File.WriteAllText(Path.Combine(folder, name), "");
            Assert.Equal(new object[] { "a", "b" }, Run("List Folder", "Folder=" + folder).All("Text Files"));
        }

        [Fact]
        public void SshCommand()
        {
            var result = Run("Remote Echo", "HostName=127.0.0.1", "UserName=root", "Text=hello");
            Assert.StartsWith("hello from ", (string)result["Standard Output"]);
            Assert.Equal(0, result["Exit Code"]);
        }
    }
}
