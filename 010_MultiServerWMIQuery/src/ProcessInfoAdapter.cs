/*
 * Turns one server;pid;owner;created;memory line from ProcessInfo into a filterable row, parsing
 * the PID and memory as integers and the creation time as a DateTime.
 */
using System;
using System.Linq;
using Pellelix.QuickIntegrationKit;

namespace MultiServerWMIQuery
{
    [PellelixData]
    public class ProcessInfoAdapter
    {
        /// <summary>
        /// Fields are read by position, so a line needs at least five ';'-separated parts in
        /// ProcessInfo's order. The Convert calls use the current culture and throw FormatException
        /// on text they cannot parse. A process without a creation date arrives as the text of
        /// DateTime.MinValue and parses back to that value.
        /// </summary>
        public ProcessInfoAdapter(string result)
        {
            string[] d = result.Split(';');

            server = d[0];
            pid = Convert.ToInt32(d[1]);
            processOwner = d[2];
            createDateTimeStamp = Convert.ToDateTime(d[3]);
            // Already in kilobytes, since ProcessInfo divided the byte count by 1024.
            memUsage = Convert.ToInt32(d[4]);
        }

        private int pid;
        private DateTime createDateTimeStamp;
        private int memUsage;
        private string server = "";
        private string processOwner = "";

        [PellelixOutput("Results - Info - Server", Description = "Server from Specified Query Execution"), PellelixFilter()]
        public string Server
        {
            get { return server; }
        }

        [PellelixOutput("Results - Info - PID", Description = "PID from Specified Query Execution"), PellelixFilter()]
        public int PID
        {
            get { return pid; }
        }

        [PellelixOutput("Results - Info - Process Owner", Description = "Process Owner from Specified Query Execution"), PellelixFilter()]
        public string ProcessOwner
        {
            get { return processOwner; }
        }

        [PellelixOutput("Results - Info - Create Date-Timestamp", Description = "Create Date-Timestamp from Specified Query Execution"), PellelixFilter()]
        public DateTime CreateDateTimeStamp
        {
            get { return createDateTimeStamp; }
        }

        [PellelixOutput("Results - Info - Memory Usage (KB)", Description = "Memory Usage in Kilobytes from Specified Query Execution"), PellelixFilter()]
        public int MemoryUsage
        {
            get { return memUsage; }
        }
    }
}
