// Stand-in of System.Management (WMI), which Linux lacks: only the members 010 calls. Every
// server name is this machine; the namespace root\CIMV2 answers WQL "SELECT * | p1, p2 FROM
// Win32_Process | Win32_OperatingSystem [WHERE p = 'v' [AND ...]]" from this machine's real
// processes (/proc) and OS.
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management
{
    /// <summary>
    /// Get matches the query with one regular expression, builds fresh objects, filters them on
    /// case-insensitive text equality and strips any properties not selected, so an unknown column
    /// throws before any filtering.
    /// </summary>
    public enum ImpersonationLevel { Impersonate = 3 }

    public enum TextFormat { Mof = 0 }

    /// <summary>Credentials and impersonation are kept as given: each server is this machine.</summary>
    public class ConnectionOptions
    {
        public ImpersonationLevel Impersonation { get; set; }
        public bool EnablePrivileges { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
    }

    public class ManagementScope
    {
        readonly string path;
        public ManagementScope(string path, ConnectionOptions options) { this.path = path; }

        /// <summary>"\\server\root\CIMV2": any server name is this machine; only root\CIMV2 is known.</summary>
        public void Connect()
        {
            if (!Regex.IsMatch(path, @"^\\\\[^\\]*\\root\\cimv2$", RegexOptions.IgnoreCase))
                throw new ArgumentException("Invalid namespace: " + path);
        }
    }

    public class ObjectQuery
    {
        public ObjectQuery(string query) { QueryString = query; }
        public string QueryString { get; private set; }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        internal readonly List<ManagementObject> Items = new List<ManagementObject>();
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class ManagementObjectSearcher
    {
        const string Condition = @"(\w+)\s*=\s*(?:'((?:[^'\\]|\\.)*)'|""((?:[^""\\]|\\.)*)""|([^\s'""]+))";
        readonly ObjectQuery query;

        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query) { this.query = query; }

        public ManagementObjectCollection Get()
        {
            Match m = Regex.Match(query.QueryString, @"^\s*SELECT\s+(.+?)\s+FROM\s+(\w+)(?:\s+WHERE\s+(" + Condition + @"(?:\s+AND\s+" + Condition + @")*))?\s*$", RegexOptions.IgnoreCase);
            // A malformed query, unknown class or unknown property throws ArgumentException here,
            // whereas System.Management reports these as ManagementException.
            if (!m.Success) throw new ArgumentException("Invalid query: " + query.QueryString);
            List<ManagementObject> all;
            if (m.Groups[2].Value.Equals("Win32_Process", StringComparison.OrdinalIgnoreCase)) all = ManagementObject.Processes();
            else if (m.Groups[2].Value.Equals("Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase)) all = new List<ManagementObject> { ManagementObject.OperatingSystem() };
            else throw new ArgumentException("Invalid class: " + m.Groups[2].Value);

            string[] selected = m.Groups[1].Value.Trim() == "*" ? null : m.Groups[1].Value.Split(',').Select(p => p.Trim()).ToArray();
            var conditions = Regex.Matches(m.Groups[3].Value, Condition).Cast<Match>().ToList();
            foreach (string name in (selected ?? new string[0]).Concat(conditions.Select(c => c.Groups[1].Value)))
                if (!all[0].Has(name)) throw new ArgumentException("Invalid query: no property " + name);

            var result = new ManagementObjectCollection();
            foreach (ManagementObject mo in all)
            {
                if (!conditions.All(c => string.Equals(Convert.ToString(mo[c.Groups[1].Value]),
                    Regex.Replace(c.Groups[2].Value + c.Groups[3].Value + c.Groups[4].Value, @"\\(.)", "$1"), StringComparison.OrdinalIgnoreCase)))
                    continue;
                if (selected != null) mo.Keep(selected);
                result.Items.Add(mo);
            }
            return result;
        }
    }

    public class ManagementObject
    {
        readonly string className;
        readonly SortedDictionary<string, object> properties = new SortedDictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        ManagementObject(string className) { this.className = className; }

        public object this[string propertyName]
        {
            // A property the object lacks, including one dropped by a SELECT list, gives null in
            // this stub, unlike System.Management, which throws ManagementException.
            get { object value; properties.TryGetValue(propertyName, out value); return value; }
        }

        /// <summary>Win32_Process.GetOwner: args[0] the user owning /proc/PID, args[1] this machine's name.</summary>
        public object InvokeMethod(string methodName, object[] args)
        {
            if (className != "Win32_Process" || methodName != "GetOwner") throw new ArgumentException("Invalid method: " + methodName);
            string uid = File.ReadAllLines("/proc/" + this["ProcessId"] + "/status").First(l => l.StartsWith("Uid:")).Split('\t')[1];
            string user = File.ReadAllLines("/etc/passwd").Select(l => l.Split(':')).Where(f => f.Length > 2 && f[2] == uid).Select(f => f[0]).FirstOrDefault();
            args[0] = user ?? uid;
            args[1] = Environment.MachineName;
            return 0u;
        }

        public string GetText(TextFormat format)
        {
            string text = "\ninstance of " + className + "\n{\n";
            foreach (var p in properties.Where(p => p.Value != null))
                text += "\t" + p.Key + " = " + (p.Value is string || p.Value is ulong
                    ? "\"" + p.Value.ToString().Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"" : p.Value) + ";\n";
            return text + "};\n";
        }

        internal void Keep(string[] selected)
        {
            foreach (string name in properties.Keys.ToList())
                if (!selected.Contains(name, StringComparer.OrdinalIgnoreCase)) properties.Remove(name);
        }

        internal bool Has(string propertyName) { return properties.ContainsKey(propertyName); }

        /// <summary>Each process of this machine (this one among them); one that ends while being read is left out.</summary>
        internal static List<ManagementObject> Processes()
        {
            var list = new List<ManagementObject>();
            foreach (Process p in Process.GetProcesses())
            {
                try { list.Add(FromProcess(p)); }
                catch (Exception e) when (e is InvalidOperationException || e is IOException) { }
            }
            return list;
        }

        static ManagementObject FromProcess(Process p)
        {
            var mo = new ManagementObject("Win32_Process");
            mo.properties["Caption"] = mo.properties["Name"] = p.ProcessName;
            mo.properties["CommandLine"] = File.ReadAllText("/proc/" + p.Id + "/cmdline").Replace('\0', ' ').Trim();
            mo.properties["CreationDate"] = Dmtf(p.StartTime);
            mo.properties["Handle"] = p.Id.ToString();
            mo.properties["ProcessId"] = (uint)p.Id;
            mo.properties["ThreadCount"] = (uint)p.Threads.Count;
            mo.properties["WorkingSetSize"] = (ulong)p.WorkingSet64;
            return mo;
        }

        internal static ManagementObject OperatingSystem()
        {
            var mo = new ManagementObject("Win32_OperatingSystem");
            var memory = File.ReadAllLines("/proc/meminfo").Select(l => l.Split(':')).ToDictionary(f => f[0], f => f[1].Replace("kB", "").Trim());
            long boot = long.Parse(File.ReadAllLines("/proc/stat").First(l => l.StartsWith("btime ")).Substring(6));
            mo.properties["Caption"] = File.ReadAllLines("/etc/os-release").Where(l => l.StartsWith("PRETTY_NAME=")).Select(l => l.Substring(12).Trim('"')).FirstOrDefault();
            mo.properties["CSName"] = Environment.MachineName;
            mo.properties["FreePhysicalMemory"] = ulong.Parse(memory["MemAvailable"]);
            mo.properties["LastBootUpTime"] = Dmtf(new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(boot).ToLocalTime());
            mo.properties["NumberOfProcesses"] = (uint)Process.GetProcesses().Length;
            mo.properties["TotalVisibleMemorySize"] = ulong.Parse(memory["MemTotal"]);
            mo.properties["Version"] = File.ReadAllText("/proc/sys/kernel/osrelease").Trim();
            return mo;
        }

        /// <summary>A local time as DMTF "yyyyMMddHHmmss.ffffff+UUU" (UTC offset in minutes).</summary>
        static string Dmtf(DateTime time)
        {
            int offset = (int)TimeZone.CurrentTimeZone.GetUtcOffset(time).TotalMinutes;
            return time.ToString("yyyyMMddHHmmss.ffffff") + (offset < 0 ? "-" : "+") + Math.Abs(offset).ToString("000");
        }
    }
}
