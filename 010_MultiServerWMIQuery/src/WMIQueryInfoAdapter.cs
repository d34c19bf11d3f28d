/*
 * Turns one WMI query result line into a filterable row of server, property name and property
 * value.
 */
using System;
using System.Linq;
using Pellelix.QuickIntegrationKit;

namespace MultiServerWMIQuery
{
    [PellelixData]
    public class WMIQueryInfoAdapter
    {
        public WMIQueryInfoAdapter(string result)
        {
            // Splits on both ';' and '=', expecting server;name=value: "web01;Caption=Windows"
            // gives web01, Caption and Windows. Only the first three parts are kept, so text after
            // a further ';' or '=' in the value is not stored.
            string[] d = result.Split(';', '=');

            server = d[0];
            propertyName = d[1];
            propertyValue = d[2];
        }

        private string server = "";
        private string propertyName = "";
        private string propertyValue = "";

        [PellelixOutput("Results - Server", Description = "Server from Specified Query Execution"), PellelixFilter()]
        public string Server
        {
            get { return server; }
        }

        [PellelixOutput("Results - Property Name", Description = "Property Name from Specified Query Execution"), PellelixFilter()]
        public string PropertyName
        {
            get { return propertyName; }
        }

        [PellelixOutput("Results - Property Value", Description = "Property Value from Specified Query Execution"), PellelixFilter()]
        public string PropertyValue
        {
            get { return propertyValue; }
        }
    }
}
