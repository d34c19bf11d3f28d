using System;
using System.IO;
using System.Collections.Generic;
using System.Security;

using Microsoft.Win32;
using Pellelix.QuickIntegrationKit;
using System.Text.RegularExpressions;
using System.Management.Automation;
using System.Management.Automation.Runspaces;

namespace QIK.ExecutePS
{
	class PSConnectAndExecute
	{
        /// <summary>
        /// Replaces every write-host, in any case, with an assignment of its arguments joined by
        /// spaces to $writehost and emits $writehost at the end, so only the last assigned value
        /// is returned. Matching is plain text, so the word inside strings or names is replaced too.
        /// </summary>
        public string WriteHostPS(string psScript)
        {
            string modScript = Regex.Replace(psScript, Regex.Escape("write-host"), "$writehost=& { \"$args\" }",
                            RegexOptions.IgnoreCase);

            // Appended on its own line so the final variable output cannot join the script's last
            // statement.
            modScript = modScript + "\r\n$writehost";

            return modScript;
        }

        public List<string> ExecutePS(string authMethod, string uri, string account, string inputPassword, string script, int connTimeout, int scriptTimeout)
        {
            List<string> output = new List<string>();

            string strOut = "";

            // PSCredential needs a SecureString, so the plain password is copied in one character
            // at a time; a null password throws here.
            SecureString password = new SecureString();

            foreach (char c in inputPassword.ToCharArray())
            {
                password.AppendChar(c);
            }

            PSCredential psCred = new PSCredential(account, password);
            string psSchema = "http://schemas.microsoft.com/powershell/Microsoft.PowerShell";
            Runspace psRunspace = null;

            // Opens the remote runspace before any command is added; it fails before the script
            // runs if the host or credentials are refused.
            RunspaceConnect(authMethod, new Uri(uri), psSchema, psCred, ref psRunspace, connTimeout, scriptTimeout);

            try
            {
                // Create powershell object to add additional Script logic
                using (PowerShell ps = PowerShell.Create())
                {
                    // Assign our persistent runspace to it
                    ps.Runspace = psRunspace;

                    ps.AddScript(script);

                    // Invoke blocks until the script ends or the operation timeout passes; each
                    // returned object becomes one output line.
                    foreach (PSObject result in ps.Invoke())
                    {
                        if (result != null)
                        {
                            strOut = result.ToString();
                        }
                        else
                        {
                            // A null result still adds an empty line, so the line count matches the
                            // number of objects returned.
                            strOut = "";
                        }
                        output.Add(strOut);
                    }
                }
            }
            finally
            {
                // Closed also when Invoke throws or times out.
                psRunspace.Close();
            }
            return output;
        }

        public void RunspaceConnect(string authMethod, Uri uri, string psSchema, PSCredential psCred, ref Runspace psRunspace, int connTimeout, int scriptTimeout)
        {

            WSManConnectionInfo connectionInfo = new WSManConnectionInfo(uri, psSchema, psCred);

            // Minutes to milliseconds; a large minute value can overflow int.
            connectionInfo.OpenTimeout = (connTimeout*60*1000);
            connectionInfo.OperationTimeout = (scriptTimeout*60*1000);

            switch (authMethod)
            {
                case "Basic":
                    connectionInfo.AuthenticationMechanism = AuthenticationMechanism.Basic;
                    break;
                case "Default":
                    connectionInfo.AuthenticationMechanism = AuthenticationMechanism.Default;
                    // Proxy authentication is set to Negotiate for every mechanism except Basic.
                    connectionInfo.ProxyAuthentication = AuthenticationMechanism.Negotiate;
                    break;
                case "Kerberos":
                    connectionInfo.AuthenticationMechanism = AuthenticationMechanism.Kerberos;
                    connectionInfo.ProxyAuthentication = AuthenticationMechanism.Negotiate;
                    break;
                case "Negotiate":
                    connectionInfo.AuthenticationMechanism = AuthenticationMechanism.Negotiate;
                    connectionInfo.ProxyAuthentication = AuthenticationMechanism.Negotiate;
                    break;
                default:
                    connectionInfo.AuthenticationMechanism = AuthenticationMechanism.Default;
                    connectionInfo.ProxyAuthentication = AuthenticationMechanism.Negotiate;
                    break;

            }


            psRunspace = RunspaceFactory.CreateRunspace(connectionInfo);
            // You must call the Open method of the Runspace object before 
            // you can call the Invoke method of the PowerShell object. 
            // This creates a new Windows PowerShell runspace and opens the connection, but does not start a command.
            psRunspace.Open();
        }
    }
}
