/*
 * Runs one WMI query against each listed server in turn and flattens every returned object's
 * properties into strings of the form "server;Name=value", gathered in one list. Servers are
 * queried in list order, and no exceptions are caught here, so a failed connection or query stops
 * the whole run.
 */
namespace MultiServerWMIQuery
{
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using System.Management;  //First add a reference in Project References to the .NET tab and add System.Management
    using Pellelix;

    public class WMIQueryResults
    {
        public List<string> QueryWMIResults(string[] flatInServerList, ConnectionOptions connOptions, string wmiNamespace, string wmiQuery)
        {
            List<string> fullWMIQueryResults = new List<string>();
            string strText = "";
            string wmiResult = "";

            //Loop through all the server names
            foreach (string wmiQueryServer in flatInServerList)
            {

                // The path takes the form \\server\namespace, and connOptions supplies the
                // connection settings.
                ManagementScope wmiScope = new ManagementScope("\\\\" + wmiQueryServer + "\\" + wmiNamespace, connOptions);
                wmiScope.Connect();
                ObjectQuery wmiQueryObject = new ObjectQuery(wmiQuery);
                ManagementObjectSearcher wmiQueryObjectSearcher = new ManagementObjectSearcher(wmiScope, wmiQueryObject);
                ManagementObjectCollection wmiQueryObjectCollection = wmiQueryObjectSearcher.Get();

                foreach (ManagementObject wmiResultObject in wmiQueryObjectCollection)
                {
                    // Picks out MOF property lines such as Name = value; and skips values that
                    // span lines, because . does not match a newline.
                    Regex propertyPattern = new Regex(@"\w+ = .*;");
                    strText = wmiResultObject.GetText(TextFormat.Mof);
                    MatchCollection mc = propertyPattern.Matches(strText);

                    for (int i = 0; i < mc.Count; i++)
                    {
                        wmiResult = mc[i].Value;
                        // For example, Caption = "Windows"; becomes Caption=Windows, and any
                        // semicolons or quotes inside the value are removed as well.
                        wmiResult = wmiResult.Replace(";", "");
                        wmiResult = wmiResult.Replace("\"", "");
                        wmiResult = wmiResult.Replace(" = ", "=");
                        fullWMIQueryResults.Add(wmiQueryServer + ";" + wmiResult);
                    }
                }
            }

            return fullWMIQueryResults;
        }
    }
}
