/*
 * Holds the settings for one PowerShell connection as private fields with defaults, each wrapped
 * by a plain get/set property that does no checking. The Pellelix attributes label every property
 * as an input, and every one except Password also as an output, so the chosen values can be read
 * back after a run.
 */
using Microsoft.Win32;
using Pellelix.QuickIntegrationKit;

namespace QIK.ExecutePS
{
    // Don't change the name of the Data Class (must be unique from all other QIK assemblies)
    [PellelixData("PS Connection Settings")]
    public class PSConnectSettings
    {
        // Inputs and outputs for the PS Connection Settings Class
        private string authMethod = "Default";
        private string hostName = "";
        /// <summary>
        /// 5985 is the usual WinRM HTTP port; nothing here range-checks it, so zero or negative
        /// values pass through unchanged.
        /// </summary>
        private int portNumber = 5985;
        private string domainName = "";
        private string userName = "";
        private string password = "";
        /// <summary>
        /// Both timeouts are in minutes: if handed to RunspaceConnect, 1 becomes 1*60*1000 = 60000
        /// ms for OpenTimeout and 4 becomes 240000 ms for OperationTimeout.
        /// </summary>
        private int connTimeout = 1;
        private int scriptTimeout = 4;
        private bool writehostInOutput = false;

        /// <summary>
        /// The Options list matches the strings RunspaceConnect switches on, and that switch is
        /// case-sensitive, so a value such as "basic" falls to its default case of Default
        /// authentication with Negotiate proxy authentication.
        /// </summary>
        [PellelixOutput("Authentication Method", Description="Authentication Method used to connect and execute the PS Script")]
        [PellelixInput("Authentication Method", Default = "Default", Options = "Basic,Default,Kerberos,Negotiate")]
        //The authMethod property
        public string AuthMethod
        {
            get { return authMethod; }
            set { authMethod = value; }
        }

        [PellelixOutput("Host Name", Description = "Host Name where the PS Script was executed")]
        [PellelixInput("Host Name")]
        //The HostName property
        public string HostName
        {
            get { return hostName; }
            set { hostName = value; }
        }

        [PellelixInput("Port Number", Default = 5985)]
        [PellelixOutput("Port Number", Description = "Port Number used to connect and execute the PS Script")]
        //The PortNumber Property
        public int PortNumber
        {
            get { return portNumber; }
            set { portNumber = value; }
        }

        [PellelixOutput("Domain Name", Description = "Domain Name used to connect and execute the PS Script")]
        [PellelixInput("Domain Name")]
        //The domainName property
        public string DomainName
        {
            get { return domainName; }
            set { domainName = value; }
        }

        [PellelixInput("User Name")]
        [PellelixOutput("User Name", Description = "User Name used to connect and execute the PS Script")]
        //The userName property
        public string UserName
        {
            get { return userName; }
            set { userName = value; }
        }

        /// <summary>
        /// No output attribute is given, so unlike every other setting the password is not reported
        /// back.
        /// </summary>
        [PellelixInput(PasswordProtected = true)]
        //The password property
        public string Password
        {
            get { return password; }
            set { password = value; }
        }

        /// <summary>
        /// The attribute default of 1 mirrors the field initializer; change both together, as with
        /// the port, script timeout and write-host defaults.
        /// </summary>
        [PellelixInput("Connection Timeout (min)", Default = 1)]
        [PellelixOutput("Connection Timeout (min)", Description = "Connection Timeout (in minutes) used for the connection to execute the PS Script")]
        //The connTimeout property
        public int ConnTimeout
        {
            get { return connTimeout; }
            set { connTimeout = value; }
        }

        [PellelixOutput("Script Timeout (min)", Description = "Script Timeout (in minutes) used for the connection to execute the PS Script")]
        [PellelixInput("Script Timeout (min)", Default = 4)]
        //The scriptTimeout property
        public int ScriptTimeout 
        {
            get { return scriptTimeout; }
            set { scriptTimeout = value; }
        }

        /// <summary>
        /// False here and in the input attribute, so scripts are left as written unless the option
        /// is switched on.
        /// </summary>
        [PellelixOutput("Include Write-Host Script 01 Data Output", Description = "True or False to determine if the Results from the PS Script 01 Execution will include additional Write-Host output data")]
        [PellelixInput("Include Write-Host Script 01 Data Output", Default = false)]
        //The writehostInOutput property
        public bool WriteHostInOutput
        {
            get { return writehostInOutput; }
            set { writehostInOutput = value; }
        }
    }
}
