/*
 * Collects the ID, owner, creation time and working-set size of every process on each server whose
 * Name equals a given name. Each process comes back as one ';'-separated line. The query and its
 * escaping match ProcessCounter, and the layout server;pid;owner;created;memoryKB is what
 * ProcessInfoAdapter splits apart. ToDateTime turns WMI's DMTF timestamp into a DateTime before it
 * is written back out as text in the current culture.
 */
using System;
using System.Collections.Generic;
using System.Management;

namespace MultiServerWMIQuery
{
    public class ProcessInfo
    {
        public List<string> ProcessInfoResults(string[] flatInServerList, ConnectionOptions connOptions, string pcProcessName)
        {
            try
            {
                string pid = "";
                string processOwner = "";
                string createDTime = "";
                string memory = "";

                List<string> processInfoResults = new List<string>();

                string counterWMINamespace = "";
                string counterWMIQuery = "";
                counterWMINamespace = "root\\CIMV2";
                string escapedProcessName = (pcProcessName ?? "").Replace("\\", "\\\\").Replace("'", "\\'");
                counterWMIQuery = "SELECT * FROM Win32_Process WHERE Name = '" + escapedProcessName + "'";

                foreach (string inServer in flatInServerList)
                {
                    // Each server gets its own scope on root\CIMV2 with the shared options. A
                    // connection or query failure on any server propagates, and no list is
                    // returned.
                    ManagementScope queryScope = new ManagementScope("\\\\" + inServer + "\\" + counterWMINamespace, connOptions);
                    queryScope.Connect();

                    ObjectQuery query = new ObjectQuery(counterWMIQuery);

                    ManagementObjectSearcher searcher = new ManagementObjectSearcher(queryScope, query);

                    ManagementObjectCollection queryCollection = searcher.Get();
                    foreach (ManagementObject mo in queryCollection)
                    {
                        string[] result = new string[2];

                        mo.InvokeMethod("GetOwner", result);

                        // A process with no CreationDate or WorkingSetSize reports
                        // DateTime.MinValue and 0, not the previous process's values.
                        createDTime = DateTime.MinValue.ToString();
                        memory = "0";
                        pid = mo["ProcessId"].ToString();
                        processOwner = result[1] + "\\" + result[0];

                        if (mo["CreationDate"] != null)
                        {
                            string creationDate = mo["CreationDate"].ToString();
                            DateTime convertedDateTime = ToDateTime(creationDate);
                            // ToDateTime ignores the DMTF offset and returns an Unspecified value.
                            // The code subtracts the local machine's current UTC offset, then
                            // calls ToLocalTime, which treats Unspecified as UTC and adds back the
                            // offset in force at that instant. With a +2 hour offset both now and
                            // then, 12:00 becomes 10:00 and then 12:00 again.
                            TimeSpan timeOffSet = TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now);
                            DateTime zeroOffSetDateTime = convertedDateTime.AddTicks(-1 * timeOffSet.Ticks);
                            DateTime localDateTime = zeroOffSetDateTime.ToLocalTime();
                            // Written in the current culture's default format, which drops
                            // milliseconds. ProcessInfoAdapter parses it back with
                            // Convert.ToDateTime in the same culture.
                            createDTime = localDateTime.ToString();
                        }

                        if (mo["WorkingSetSize"] != null)
                        {
                            // WorkingSetSize is in bytes, and integer division gives whole
                            // kilobytes, e.g. 5,000,000 becomes 4882.
                            long memUsage = Convert.ToInt64(mo["WorkingSetSize"].ToString()) / 1024;
                            memory = memUsage.ToString();
                        }

                        // The field order here must match the indices ProcessInfoAdapter reads.
                        processInfoResults.Add(inServer + ";" + pid + ";" + processOwner + ";" + createDTime + ";" + memory);
                    }

                }

                return processInfoResults;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Parses a 25-character DMTF string laid out as yyyymmddHHMMSS.mmmmmmsUUU. A null, empty
        /// or other-length string gives DateTime.MinValue. A field written as asterisks keeps its
        /// default: current year, January, day 1, zero time. The sign and UTC offset at the end are
        /// ignored.
        /// </summary>
        static DateTime ToDateTime(string dmtfDate)
        {
            int year = DateTime.Now.Year;
            int month = 1;
            int day = 1;
            int hour = 0;
            int minute = 0;
            int second = 0;
            int millisec = 0;

            string dmtf = dmtfDate;

            string tempString = string.Empty;

            if (string.Empty == dmtf || dmtf == null)
            {
                return DateTime.MinValue;
            }

            if (dmtf.Length != 25)
            {
                return DateTime.MinValue;
            }

            tempString = dmtf.Substring(0, 4);
            if ("****" != tempString)
                year = int.Parse(tempString);

            tempString = dmtf.Substring(4, 2);
            if ("**" != tempString)
                month = int.Parse(tempString);

            tempString = dmtf.Substring(6, 2);
            if ("**" != tempString)
                day = int.Parse(tempString);

            tempString = dmtf.Substring(8, 2);
            if ("**" != tempString)
                hour = int.Parse(tempString);

            tempString = dmtf.Substring(10, 2);
            if ("**" != tempString)
                minute = int.Parse(tempString);

            tempString = dmtf.Substring(12, 2);
            if ("**" != tempString)
                second = int.Parse(tempString);

            // Positions 15 to 17 are the first three digits after the '.', used as milliseconds.
            // The microsecond digits at 18 to 20 are dropped.
            tempString = dmtf.Substring(15, 3);
            if ("***" != tempString)
                millisec = int.Parse(tempString);

            DateTime dateTime = new DateTime(year, month, day, hour, minute, second, millisec);
            return dateTime;
        }
    }
}
