/*
 * Counts, on each server, the Win32_Process instances whose Name equals a given process name, then
 * ranks the servers by that count. Each count is zero-padded and put in front of its server name,
 * so plain string sorting orders the entries by count. sortResults sorts the list in place and
 * stores the lowest and highest servers and the ordered name lists in instance fields.
 * ProcessCounterResuts packs those into a five-item list, building the unsorted joined string
 * before either sort and running the ascending sort before the descending one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;

namespace MultiServerWMIQuery
{
    public class ProcessCounter
    {
        /// <summary>
        /// Width of the count prefix: 7 becomes "007", so string order matches numeric order for
        /// counts 0 to 999. trimAmount (4) is this width plus the hyphen, the prefix length cut off
        /// to recover a server name.
        /// </summary>
        static int padAmount = 3;
        private string pcSortedASCOutServers = "";
        private string pcSortedDESCOutServers = "";
        private string pcServerWithHighestCount = "";
        private string pcServerWithLowestCount = "";
        private int trimAmount = padAmount + 1;

        public List<string> ProcessCounterResuts(string[] flatInServerList, ConnectionOptions connOptions, string pcProcessName)
        {
            try
            {
                string outServersWithProcessCounts = "";
                List<string> outServerList = new List<string>();
                List<string> pcResults = new List<string>();

                string counterWMINamespace = "";
                string counterWMIQuery = "";
                counterWMINamespace = "root\\CIMV2";
                // Escapes backslashes and single quotes for the WQL string literal, so a'b.exe
                // becomes a\'b.exe inside the quotes. Null is treated as an empty name.
                string escapedProcessName = (pcProcessName ?? "").Replace("\\", "\\\\").Replace("'", "\\'");
                counterWMIQuery = "SELECT * FROM Win32_Process" + " WHERE Name = '" + escapedProcessName + "'";

                foreach (string inServer in flatInServerList)
                {
                    // Each server gets its own scope with the shared options. If Connect or Get
                    // throws for one server, the whole call ends, because the catch rethrows.
                    ManagementScope queryScope = new ManagementScope("\\\\" + inServer + "\\" + counterWMINamespace, connOptions);
                    queryScope.Connect();

                    ObjectQuery query = new ObjectQuery(counterWMIQuery);

                    ManagementObjectSearcher searcher = new ManagementObjectSearcher(queryScope, query);

                    ManagementObjectCollection queryCollection = searcher.Get();
                    int pcCount = 0;
                    // Only the number of matches is needed, so the collection is counted by
                    // enumerating it.
                    foreach (ManagementObject mo in queryCollection)
                    {
                        pcCount++;
                    }

                    // Entries have the form count-server, e.g. 12 matches on web01 gives
                    // "012-web01". ProcessCountInfoAdapter and the trims in sortResults rely on
                    // this layout.
                    outServerList.Add(Convert.ToString(pcCount).PadLeft(padAmount, '0') + "-" + inServer);
                }

                foreach (string outServer in outServerList)
                {
                    outServersWithProcessCounts = outServersWithProcessCounts + ";" + outServer;
                }

                // Drops the ';' the loop puts before every entry. The server array always has at
                // least one element, so the string is never empty here.
                outServersWithProcessCounts = outServersWithProcessCounts.Substring(1, outServersWithProcessCounts.Length - 1);

                // Both calls sort this list in place. outServersWithProcessCounts was built first,
                // so it keeps the input order.
                sortResults(outServerList, "ASC");
                sortResults(outServerList, "DESC");

                pcResults.Add(outServersWithProcessCounts);
                pcResults.Add(pcServerWithLowestCount);
                pcResults.Add(pcSortedASCOutServers);
                pcResults.Add(pcServerWithHighestCount);
                pcResults.Add(pcSortedDESCOutServers);

                return pcResults;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Sorts the list in place and joins it with a leading ';', so splitting gives an empty
        /// first element and the top entry at index 1. For "000-b", "003-a", "001-c", ASC gives
        /// lowest "b" and "b;c;a", and DESC gives highest "a" and "a;c;b". Equal counts fall back
        /// to name order, reversed for DESC.
        /// </summary>
        public void sortResults(List<string> serverList, string sortType)
        {
            string sortResult = "";

            if (sortType == "ASC")
            {
                serverList.Sort();
            }
            else if (sortType == "DESC")
            {
                serverList.Sort();
                serverList.Reverse();
            }

            foreach (string serverCount in serverList)
            {
                sortResult = sortResult + ";" + serverCount;
            }

            if (sortType == "ASC")
            {
                string[] pcLowSortOutServers = sortResult.Split(';');
                pcServerWithLowestCount = pcLowSortOutServers[1];
                pcServerWithLowestCount = pcServerWithLowestCount.Substring(trimAmount, pcServerWithLowestCount.Length - trimAmount);
                foreach (string pcLowSortedOutServer in pcLowSortOutServers)
                {
                    // Skips the empty element before the first ';'. Every other entry has its
                    // four-character count prefix cut off.
                    if (pcLowSortedOutServer.Length > 0)
                    {
                        pcSortedASCOutServers = pcSortedASCOutServers + ";" + pcLowSortedOutServer.Substring(trimAmount, pcLowSortedOutServer.Length - trimAmount);
                    }
                }

                // Removes the leading ';' from the joined names.
                pcSortedASCOutServers = pcSortedASCOutServers.Substring(1, pcSortedASCOutServers.Length - 1);
            }
            else if (sortType == "DESC")
            {
                string[] pcHighSortOutServers = sortResult.Split(';');
                pcServerWithHighestCount = pcHighSortOutServers[1];
                pcServerWithHighestCount = pcServerWithHighestCount.Substring(trimAmount, pcServerWithHighestCount.Length - trimAmount);
                foreach (string pcHighSortedOutServer in pcHighSortOutServers)
                {
                    if (pcHighSortedOutServer.Length > 0)
                    {
                        pcSortedDESCOutServers = pcSortedDESCOutServers + ";" + pcHighSortedOutServer.Substring(trimAmount, pcHighSortedOutServer.Length - trimAmount);
                    }
                }

                // Removes the leading ';' from the joined names in descending order.
                pcSortedDESCOutServers = pcSortedDESCOutServers.Substring(1, pcSortedDESCOutServers.Length - 1);
            }
        }
    }
}
