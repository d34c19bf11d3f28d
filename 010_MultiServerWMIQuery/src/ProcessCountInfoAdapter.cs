/*
 * Turns one "count-server" entry from ProcessCounter into a filterable row holding an integer
 * count and a server name.
 */
using System;
using System.Linq;
using Pellelix.QuickIntegrationKit;

namespace MultiServerWMIQuery
{
    [PellelixData]
    public class ProcessCountInfoAdapter
    {
        public ProcessCountInfoAdapter(string result)
        {
            // Expects "count-server", e.g. "007-web01" gives count 7 and server "web01".
            string[] d = result.Split(new[] { '-' }, 2);

            // The split is limited to two parts, so a hyphenated server name stays whole:
            // "012-app-02" gives 12 and "app-02". Convert.ToInt32 drops the leading zeros.
            processCount = Convert.ToInt32(d[0]);
            server = d[1];
        }

        private int processCount;
        private string server = "";

        [PellelixOutput("Results - Count - Server", Description = "Server from Specified Query Execution"), PellelixFilter()]
        public string Server
        {
            get { return server; }
        }

        [PellelixOutput("Results - Count - Process Count", Description = "Process Count from Specified Query Execution"), PellelixFilter()]
        public int ProcessCount
        {
            get { return processCount; }
        }
    }
}
