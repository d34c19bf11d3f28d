/*
 * Runs WMI work against every server in a delimited list and publishes both single-value outputs
 * and correlated result rows. Design and Execute both branch on the Impersonate and Functionality
 * settings, using the same mode strings. Execute splits the server list and builds one
 * ConnectionOptions for all servers. It then hands off to WMIQueryResults, ProcessInfo or
 * ProcessCounter by mode. Their delimited strings become adapter objects through the private
 * iterators and are passed to PublishRange, while echoed inputs and single results are gathered in
 * a dictionary and published last.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Management;
using System.Text.RegularExpressions;
using Pellelix.QuickIntegrationKit;

namespace MultiServerWMIQuery
{
    [PellelixObject("Multi-Server WMI Query", Description = "Execute a WMI Query on Multiple Servers and Get Correlated Result Data; 3 Functional Modes: WMI Query Results, Process Info, and Process Counter.")]
    public class MultiServerWMI : IPellelixObject
    {
        /// <summary>
        /// Backing field for Settings. Design and Execute both read Impersonate and Functionality
        /// from it, so it must be assigned before either runs, or they throw
        /// NullReferenceException.
        /// </summary>
        private WMISettings settings;

        [PellelixConfiguration]
        [PellelixOutput]
        public WMISettings Settings
        {
            get { return settings; }
            set { settings = value; }
        }

 
        /// <summary>
        /// Declares inputs and outputs from the current settings. Username and Password exist only
        /// when Impersonate is false, and the switch adds each mode's own inputs, outputs and
        /// correlated types. The server list, the delimiter and the echoed settings are declared in
        /// every case.
        /// </summary>
        public void Design(IPellelixDesigner designer)
        {
            try
            {
                impersonate = settings.Impersonate;

                if (impersonate == false)
                {
                    designer.AddInput("Username");
                    designer.AddInput("Password").PasswordProtect();
                    designer.AddOutput("Username").WithDescription("Username used to Authenticate to the Servers");
                }

                functionality = settings.Functionality;

                // Case labels are compared exactly, including letter case, and are the same
                // strings Execute switches on. An unmatched mode adds only the common inputs and
                // outputs declared after the switch.
                switch (functionality)
                {
                    case ("WMI Query Results"):
                        designer.AddInput("WMI Namespace").WithDefaultValue("root\\CIMV2");
                        designer.AddInput("WMI Query");
                        designer.AddOutput("WMI Namespace").WithDescription("WMI Namespace used for the WMI Query Executed");
                        designer.AddOutput("WMI Query").WithDescription("WMI Query Executed");
                        designer.AddOutput("Server/Property Count").AsNumber().WithDescription("Server/Property Count Result based on the WMI Query Executed");
                        // Execute publishes WMIQueryInfoAdapter objects through PublishRange in
                        // this mode, so this type is declared as the correlated data.
                        designer.AddCorellatedData(typeof(WMIQueryInfoAdapter));
                        break;
                    case ("Process Info"):
                        designer.AddInput("Process Name");
                        designer.AddOutput("Process Name").WithDescription("Name of the Process which was Queried for on each Server");
                        designer.AddOutput("Total Process Count").AsNumber().WithDescription("Total Process Count Result");
                        designer.AddCorellatedData(typeof(ProcessInfoAdapter));
                        break;
                    // Declares two correlated types: ProcessCountInfoAdapter, one row per server,
                    // and ProcessInfoAdapter, one row per matching process. Their output names
                    // differ by the "Results - Count" and "Results - Info" prefixes.
                    case ("Process Counter"):
                        designer.AddInput("Process Name");
                        designer.AddOutput("Process Name").WithDescription("Name of the Process which was Counted on each Server");
                        designer.AddOutput("Server with the Lowest Process Count").WithDescription("Server with the Lowest Process Count Result based on the Process Count");
                        designer.AddOutput("Sorted-ASC Delimited Server List by Process Count").WithDescription("Sorted (Ascending) Delimited Server List Result based on the Process Count");
                        designer.AddOutput("Server with the Highest Process Count").WithDescription("Server with the Highest Process Count Result based on the Process Count");
                        designer.AddOutput("Sorted-DESC Delimited Server List by Process Count").WithDescription("Sorted (Decending) Delimited Server List Result based on the Process Count");

                        designer.AddOutput("Server Count").AsNumber().WithDescription("Server Count Result based on the Specified Delimited List");
                        designer.AddCorellatedData(typeof(ProcessCountInfoAdapter));

                        designer.AddOutput("Total Process Count").AsNumber().WithDescription("Total Process Count Result");
                        designer.AddCorellatedData(typeof(ProcessInfoAdapter));
                        break;
                }

                designer.AddInput("Delimited Server List");
                designer.AddInput("Delimiter");

                designer.AddOutput("Delimited Server List").WithDescription("Delimited Server List");
                designer.AddOutput("Delimiter").WithDescription("Delimiter for Delimited Server List");
                designer.AddOutput("Impersonate").WithDescription("True/False whether Impersonation was used to Authenticate to the Servers");
                designer.AddOutput("Functionality").WithDescription("WMI Query Results, Process Info or Process Counter based on Configuration");
            }
            catch (Exception)
            {
                throw;
            }
        }


        /// <summary>
        /// Credentials or impersonation go into one ConnectionOptions shared by every server. The
        /// mode branch runs all of its queries before it publishes anything, and the echoed values
        /// go out last. A connection or query failure on any server therefore ends the run with
        /// nothing published, because every catch here rethrows.
        /// </summary>
        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            try
            {
                // Holds the single-value outputs for the one Publish call at the end.
                // Dictionary.Add throws on a repeated key, so each key is added at most once on
                // every path: Username only without impersonation, and Process Name only in the
                // two process modes.
                Dictionary<string, object> cfg = new Dictionary<string, object>();

                ConnectionOptions connOptions = new ConnectionOptions();

                impersonate = settings.Impersonate;

                // With impersonation, the caller's own identity is used and its privileges are
                // enabled. Otherwise the Username and Password inputs, which Design declares only
                // in that case, become explicit credentials.
                if (impersonate == true)
                {
                    connOptions.Impersonation = ImpersonationLevel.Impersonate;
                    connOptions.EnablePrivileges = true;
                }
                else
                {
                    username = request.Inputs["Username"].AsString();
                    password = request.Inputs["Password"].AsString();
                    connOptions.Username = username;
                    connOptions.Password = password;
                    cfg.Add("Username", username);
                }

                inServers = request.Inputs["Delimited Server List"].AsString();
                delimiter = request.Inputs["Delimiter"].AsString();

                // An empty pattern would make Regex.Split break between every character. A
                // placeholder pattern keeps the whole input as one server name unless that text
                // appears in it, and the placeholder is what is echoed as the Delimiter output.
                if (delimiter.Length == 0)
                {
                    delimiter = "##NO_DELIMITER##";
                }

                // The delimiter is treated as a regular-expression pattern, so characters such as
                // '.' or '|' keep their regex meaning. For "web01,web02" with "," this gives two
                // names, and Regex.Split always returns at least one element.
                string[] flatInServerList = Regex.Split(inServers, delimiter);

                wmiNamespace = request.Inputs["WMI Namespace"].AsString();
                wmiQuery = request.Inputs["WMI Query"].AsString();

                functionality = settings.Functionality;

                switch (functionality)
                {
                    case ("WMI Query Results"):
                        WMIQueryResults wmiQueryResults = new WMIQueryResults();

                        List<string> outWMIQueryResults = new List<string>();

                        outWMIQueryResults = wmiQueryResults.QueryWMIResults(flatInServerList, connOptions, wmiNamespace, wmiQuery);

                        // The iterator is lazy: adapters are built, and a malformed line throws,
                        // only while PublishRange enumerates them. The value PublishRange returns
                        // becomes the count output.
                        var wmiQueryResultSet = GetWMIQueryResults(outWMIQueryResults);

                        int wmiFilterCount = response.WithFiltering().PublishRange(wmiQueryResultSet);

                        response.Publish("Server/Property Count", wmiFilterCount);
                        break;
                    case ("Process Info"):
                        ProcessInfo processInfo = new ProcessInfo();

                        List<string> piOutProcessResults = new List<string>();

                        piProcessName = request.Inputs["Process Name"].AsString();

                        piOutProcessResults = processInfo.ProcessInfoResults(flatInServerList, connOptions, piProcessName);

                        cfg.Add("Process Name", piProcessName);

                        var piProcessCountSet = GetProcessInfoResults(piOutProcessResults);

                        int piFilterCount = response.WithFiltering().PublishRange(piProcessCountSet);

                        response.Publish("Total Process Count", piFilterCount);
                        break;
                    case ("Process Counter"):
                        ProcessCounter processCounter = new ProcessCounter();

                        List<string> pcOutProcessResults = new List<string>();

                        ProcessInfo pcProcessInfo = new ProcessInfo();

                        List<string> pcProcessInfoResults = new List<string>();

                        pcProcessName = request.Inputs["Process Name"].AsString();

                        // Returns five strings in a fixed order: the unsorted ';'-joined
                        // "count-server" list, the lowest-count server, the ascending list, the
                        // highest-count server and the descending list. The indices below depend
                        // on that order.
                        pcOutProcessResults = processCounter.ProcessCounterResuts(flatInServerList, connOptions, pcProcessName);

                        pcOutServersWithProcessCounts = pcOutProcessResults[0];
                        pcServerWithLowestCount = pcOutProcessResults[1];
                        pcSortedASCOutServers = pcOutProcessResults[2];
                        pcServerWithHighestCount = pcOutProcessResults[3];
                        pcSortedDESCOutServers = pcOutProcessResults[4];

                        // A second, separate query round over the same servers produces the
                        // per-process rows. Processes can start or stop between the two rounds, so
                        // the two totals need not agree.
                        pcProcessInfoResults = pcProcessInfo.ProcessInfoResults(flatInServerList, connOptions, pcProcessName);

                        cfg.Add("Process Name", pcProcessName);
                        cfg.Add("Server with the Lowest Process Count", pcServerWithLowestCount);
                        cfg.Add("Sorted-ASC Delimited Server List by Process Count", pcSortedASCOutServers);
                        cfg.Add("Server with the Highest Process Count", pcServerWithHighestCount);
                        cfg.Add("Sorted-DESC Delimited Server List by Process Count", pcSortedDESCOutServers);
                        
                        // This string is still in input-server order with zero-padded counts, e.g.
                        // "002-web01;000-web02", and becomes one ProcessCountInfoAdapter per
                        // server.
                        var pcProcessCountSet = GetProcessCountResults(pcOutServersWithProcessCounts);

                        int pcFilterCount = response.WithFiltering().PublishRange(pcProcessCountSet);

                        response.Publish("Server Count", pcFilterCount);

                        var pcProcessInfoSet = GetProcessInfoResults(pcProcessInfoResults);

                        int pcProcessInfoFilterCount = response.WithFiltering().PublishRange(pcProcessInfoSet);

                        response.Publish("Total Process Count", pcProcessInfoFilterCount);
                        break;
                }

                // Added after the mode branch in every mode. Impersonate goes in as a bool, and
                // Delimiter as the placeholder when the input was empty.
                cfg.Add("Delimited Server List", inServers);
                cfg.Add("Delimiter", delimiter);
                cfg.Add("WMI Namespace", wmiNamespace);
                cfg.Add("WMI Query", wmiQuery);
                cfg.Add("Impersonate", impersonate);
                cfg.Add("Functionality", functionality);

                response.Publish(cfg);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Each adapter is constructed only as PublishRange pulls it, so parsing errors surface
        /// during publishing rather than when this is called.
        /// </summary>
        private IEnumerable<WMIQueryInfoAdapter> GetWMIQueryResults(List<string> wmiQueryResults)
        {
            foreach (string wmiQueryResult in wmiQueryResults)
            {
                yield return new WMIQueryInfoAdapter(wmiQueryResult);
            }
        }

        private IEnumerable<ProcessCountInfoAdapter> GetProcessCountResults(string processCountResults)
        {
            string[] piResults = processCountResults.Split(';');

            foreach (string piResult in piResults)
            {
                yield return new ProcessCountInfoAdapter(piResult);
            }
        }

        private IEnumerable<ProcessInfoAdapter> GetProcessInfoResults(List<string> processInfoResults)
        {
            foreach (string processInfoResult in processInfoResults)
            {
                yield return new ProcessInfoAdapter(processInfoResult);
            }
        }

        /// <summary>
        /// Per-instance working copies of settings and inputs. Execute reassigns each one it uses
        /// before reading it (Username and Password only when not impersonating), so the published
        /// values come from the current run.
        /// </summary>
        bool impersonate = true;
        string functionality = "";
        string username = "";
        string password = "";
        string inServers = "";
        string delimiter = "";
        string wmiQuery = "";
        string wmiNamespace = "";

        //Process Count
        string pcProcessName = "";
        /// <summary>
        /// Hold the five strings unpacked from ProcessCounterResuts in Process Counter mode. The
        /// first feeds GetProcessCountResults, and the other four are published through the
        /// dictionary.
        /// </summary>
        string pcOutServersWithProcessCounts = "";
        string pcServerWithLowestCount = "";
        string pcSortedASCOutServers = "";
        string pcServerWithHighestCount = "";
        string pcSortedDESCOutServers = "";

        //Process Info
        string piProcessName = "";
    }
}
