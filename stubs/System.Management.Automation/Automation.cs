// Stand-in of System.Management.Automation (PowerShell hosting), which Mono lacks: only the members
// 001 and 014 call. Each Invoke runs the script in pwsh (the NuGet dotnet tool PowerShell, found on
// PATH) and rebuilds its output objects, each with its text and its properties' values as text.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security;
using System.Text;
using System.Xml.Linq;
using System.Management.Automation.Runspaces;

namespace System.Management.Automation
{
    public class PSMemberInfo
    {
        public string Name { get; internal set; }
        public object Value { get; internal set; }
    }

    public class PSMemberInfoCollection<T> where T : PSMemberInfo
    {
        internal readonly List<T> Items = new List<T>();

        /// <summary>The member of that name (any case), or null.</summary>
        public T this[string name]
        {
            get { return Items.FirstOrDefault(m => string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase)); }
        }
    }

    public class PSObject
    {
        readonly string _text;
        readonly PSMemberInfoCollection<PSMemberInfo> _members = new PSMemberInfoCollection<PSMemberInfo>();

        internal PSObject(XElement element)
        {
            _text = (string)element.Element("T");
            foreach (var property in element.Elements("P"))
                _members.Items.Add(new PSMemberInfo { Name = (string)property.Attribute("N"), Value = property.Attribute("Null") == null ? property.Value : null });
        }

        public PSMemberInfoCollection<PSMemberInfo> Members { get { return _members; } }

        public override string ToString() { return _text; }
    }

    public sealed class PSCredential
    {
        public PSCredential(string userName, SecureString password) { }
    }

    public sealed class PowerShell : IDisposable
    {
        string _script = "";

        public static PowerShell Create() { return new PowerShell(); }

        public Runspace Runspace { get; set; }

        public PowerShell AddScript(string script)
        {
            _script += script + "\n";
            return this;
        }

        /// <summary>Runs the script until it ends or the remote runspace's operation timeout passes.</summary>
        public Collection<PSObject> Invoke()
        {
            var connection = Runspace == null ? null : Runspace.ConnectionInfo as WSManConnectionInfo;
            return Pwsh.Run(_script, connection == null ? -1 : connection.OperationTimeout);
        }

        public void Dispose() { }
    }

    public class RunspaceInvoke : IDisposable
    {
        public Collection<PSObject> Invoke(string script) { return Pwsh.Run(script, -1); }

        public void Dispose() { }
    }

    static class Pwsh
    {
        // Reads the script from standard input, runs it, and writes each output object ($null as
        // Null) with its text and properties to the file OUTPUT. Write-Host text is not output, as
        // under a hosting application; a terminating error ends with exit 1.
        const string Wrapper = @"
$text = [Console]::In.ReadToEnd()
function Esc($s) { [Security.SecurityElement]::Escape([string]$s) }
try {
    & ([scriptblock]::Create($text)) 6>$null | ForEach-Object {
        if ($null -eq $_) { '<O Null=""1"" />' } else {
            '<O><T>' + (Esc $_.psobject.ToString()) + '</T>'
            foreach ($p in $_.psobject.Properties) {
                try { $v = $p.Value } catch { $v = $null }
                if ($null -eq $v) { '<P N=""' + (Esc $p.Name) + '"" Null=""1"" />' } else { '<P N=""' + (Esc $p.Name) + '"">' + (Esc $v) + '</P>' }
            }
            '</O>'
        }
    } | Set-Content -LiteralPath 'OUTPUT' -Encoding utf8
} catch { [Console]::Error.WriteLine($_.Exception.GetBaseException().Message); exit 1 }";

        internal static Collection<PSObject> Run(string script, int timeout)
        {
            string output = Path.GetTempFileName();
            var info = new ProcessStartInfo("pwsh", "-NoProfile -NonInteractive -EncodedCommand "
                + Convert.ToBase64String(Encoding.Unicode.GetBytes(Wrapper.Replace("OUTPUT", output))));
            info.UseShellExecute = false;
            info.RedirectStandardInput = info.RedirectStandardOutput = info.RedirectStandardError = true;
            try
            {
                using (var process = Process.Start(info))
                {
                    process.StandardInput.Write(script);
                    process.StandardInput.Close();
                    process.OutputDataReceived += delegate { };
                    process.BeginOutputReadLine();
                    var error = process.StandardError.ReadToEndAsync();
                    if (!process.WaitForExit(timeout))
                    {
                        process.Kill();
                        throw new TimeoutException("The script did not end within " + timeout + " ms.");
                    }
                    process.WaitForExit();
                    if (process.ExitCode != 0) throw new InvalidOperationException(error.Result.Trim());
                }
                var objects = XElement.Parse("<R>" + File.ReadAllText(output) + "</R>").Elements("O");
                return new Collection<PSObject>(objects.Select(o => o.Attribute("Null") == null ? new PSObject(o) : null).ToList());
            }
            finally
            {
                File.Delete(output);
            }
        }
    }
}
