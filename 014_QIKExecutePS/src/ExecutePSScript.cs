/*
 * Defines a Pellelix integration object that runs up to five PowerShell scripts against one remote
 * host, through a WSMan URI built from its inputs. Design declares the inputs, the published
 * outputs and six correlated data types. Execute reads those inputs and builds the URI and account
 * once. It then hands them, with each script, to one shared PSConnectAndExecute instance. Each
 * script's returned lines are wrapped one per adapter object by a matching iterator and published
 * through the response's filtering, while the script text and result count are published as plain
 * outputs.
 */
using System;
using System.Collections.Generic;
using System.Management.Automation;
using System.Management.Automation.Runspaces;
using Pellelix.QuickIntegrationKit;
using System.Collections;

namespace QIK.ExecutePS
{
    /// <summary>
    /// The display name and description given here are what the platform shows for this object.
    /// </summary>
    [PellelixObject("Execute PS Script", 
        Description = "Execute a PowerShell Script with all connection information local to the object.")
    ]

    public class ExecutePSScript : IPellelixObject
    {
        /// <summary>
        /// Only supplies the choices for the Authentication Method input's browser; Execute reads
        /// the selection back as text, so renaming a member changes the string handed to ExecutePS.
        /// </summary>
        public enum authMethods
        {
            Basic,
            /// <summary>
            /// Matched by name by WithDefaultValue("Default") in Design, so renaming this member
            /// means changing that default too.
            /// </summary>
            Default,
            Kerberos,
            Negotiate
        }

        /// <summary>
        /// Registers the object's contract with the designer: inputs, outputs and correlated data
        /// types. The names used here are the keys Execute looks up in request.Inputs and publishes
        /// to, so a rename must be made in both places.
        /// </summary>
        public void Design(IPellelixDesigner designer)
        {
            try
            {
                #region INPUT CONFIGURATION
                // Script 01 is the one required script; Scripts 02 to 05 are marked NotRequired
                // further down.
                designer.AddInput("PS Script 01");
                designer.AddInput("Authentication Method").
                    WithEnumBrowser(typeof(authMethods)).
                    WithDefaultValue("Default");
                designer.AddInput("Host Name").
                    WithComputerBrowser();     
                // 5985 is the standard WSMan HTTP port, which matches the http scheme Execute puts
                // in the URI.
                designer.AddInput("Port Number").
                    WithDefaultValue(5985); 
                designer.AddInput("Domain Name"); 
                designer.AddInput("User Name"); 
                // Masked in the designer; Execute passes the password on to ExecutePS but never
                // publishes it as an output.
                designer.AddInput("Password").PasswordProtect();
                // Both timeouts are handed to ExecutePS as whole minutes, exactly as read.
                designer.AddInput("Connection Timeout (min)").
                    WithDefaultValue(1);
                designer.AddInput("Script Timeout (min)").
                    WithDefaultValue(4);
                // When true, Execute runs an extra, reworked copy of Script 01, but only if the
                // script text contains write-host.
                designer.AddInput("Include Write-Host Script 01 Data Output").
                    WithBooleanBrowser().WithDefaultValue(false);

                // An empty value for any of these makes Execute skip that script and its two
                // outputs.
                designer.AddInput("PS Script 02").NotRequired();
                designer.AddInput("PS Script 03").NotRequired();
                designer.AddInput("PS Script 04").NotRequired();
                designer.AddInput("PS Script 05").NotRequired();
                #endregion

                #region OUTPUT CONFIGURATION
                // Every output name here must match a Publish call in Execute; on a run where a
                // script is skipped, its outputs are simply not published.
                designer.AddOutput("PS Script 01").
                    WithDescription("Primary PS Script 01 Executed").
                    AsString();

                designer.AddOutput("Authentication Method").
                        WithDescription("Authentication Method used to connect and execute the PS Script").
                        AsString();

                designer.AddOutput("Host Name").
                    WithDescription("Host Name where the PS Script was executed").
                    AsString();

                designer.AddOutput("Port Number").
                    WithDescription("Port Number used to connect and execute the PS Script").
                    AsNumber();

                designer.AddOutput("Domain Name").
                        WithDescription("Domain Name used to connect and execute the PS Script").
                        AsString();

                designer.AddOutput("User Name").
                        WithDescription("User Name used to connect and execute the PS Script").
                        AsString();

                designer.AddOutput("Connection Timeout (min)").
                        WithDescription("Connection Timeout (in minutes) used for the connection to execute the PS Script").
                        AsNumber();

                designer.AddOutput("Script Timeout (min)").
                        WithDescription("Script Timeout (in minutes) used for the connection to execute the PS Script").
                        AsNumber();

                designer.AddOutput("URI").
                        WithDescription("URI used to connect to the host").
                        AsString();

                designer.AddOutput("Account").
                        WithDescription("Account used to connect to the host").
                        AsString();

                designer.AddOutput("PS Execution 01 Result Count").
                        WithDescription("Count of results from PS Script 01 execution").
                        AsNumber();

                designer.AddOutput("Include Write-Host Script 01 Data Output").
                        WithDescription("True or False to determine if the Results from the PS Script 01 Execution will include additional Write-Host output data").
                        AsString();

                // Published only when the Write-Host option is on and Script 01 contains
                // write-host.
                designer.AddOutput("PS Script 01 (with Write-Host)").
                        WithDescription("PS Script 01 Executed with 'Write-Host' commands replaced with '$writehost='").
                        AsString();

                designer.AddOutput("PS Execution 01 Result (with Write-Host) Count").
                        WithDescription("Count of results from PS Script 01 execution (with Write-Host in output)").
                        AsNumber();

                designer.AddOutput("PS Script 02").
                    WithDescription("Optional PS Script 02 Executed");

                designer.AddOutput("PS Execution 02 Result Count").
                    WithDescription("Count of results from PS Script 02 execution").
                    AsNumber();

                designer.AddOutput("PS Script 03").
                    WithDescription("Optional PS Script 03 Executed");

                designer.AddOutput("PS Execution 03 Result Count").
                    WithDescription("Count of results from PS Script 03 execution").
                    AsNumber();

                designer.AddOutput("PS Script 04").
                    WithDescription("Optional PS Script 04 Executed");

                designer.AddOutput("PS Execution 04 Result Count").
                    WithDescription("Count of results from PS Script 04 execution").
                    AsNumber();

                designer.AddOutput("PS Script 05").
                    WithDescription("Optional PS Script 05 Executed");

                designer.AddOutput("PS Execution 05 Result Count").
                    WithDescription("Count of results from PS Script 05 execution").
                    AsNumber();
                #endregion

                #region DATA CONFIGURATION
                // Each type registered here is published as rows through
                // response.WithFiltering().PublishRange in Execute; the adapter for Script 05
                // exposes one string property marked as both an output and a filter.
                designer.AddCorellatedData(typeof(PSResultDataAdapter01));
                designer.AddCorellatedData(typeof(PSResultDataAdapter02));
                designer.AddCorellatedData(typeof(PSResultDataAdapter03));
                designer.AddCorellatedData(typeof(PSResultDataAdapter04));
                designer.AddCorellatedData(typeof(PSResultDataAdapter05));
                designer.AddCorellatedData(typeof(WriteHostResultDataAdapter));
                #endregion

            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Runs the scripts in a fixed order: the optional Write-Host pass of Script 01, then
        /// Scripts 02 to 05, then Script 01 itself, and finally publishes Script 01's settings.
        /// Every ExecutePS call uses the same authentication method, URI, account, password and
        /// timeouts. Exceptions propagate to the platform, so a failure in an earlier script stops
        /// the later ones, including Script 01, and the remaining Publish calls are never reached.
        /// </summary>
        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            try
            {
                List<String> psResultInfo01=new List<string>();
                String PSScript01 = "";
                String authenticationMethod = "Default";
                String hostName = "";
                int portNumber = 5985;
                String domainName = "";
                String userName = "";
                String password = "";
                int connectionTimeout = 1;
                int scriptTimeout = 4;
                String URI = "";
                String account = "";
                int psResultCount01 = 0;
                String psScript02 = "";
                String psScript03 = "";
                String psScript04 = "";
                String psScript05 = "";
                Boolean writehostInclude=false;

                // Inputs are read by their exact designer names; any mismatch with Design breaks
                // the lookup.
                PSScript01 = request.Inputs["PS Script 01"].AsString();
                authenticationMethod = request.Inputs["Authentication Method"].AsString();
                hostName = request.Inputs["Host Name"].AsString();
                // Read as a 16-bit value and stored in an int; both timeouts below are read the
                // same way.
                portNumber = request.Inputs["Port Number"].AsInt16();
                domainName = request.Inputs["Domain Name"].AsString();
                userName = request.Inputs["User Name"].AsString();
                password = request.Inputs["Password"].AsString();
                connectionTimeout = request.Inputs["Connection Timeout (min)"].AsInt16();
                scriptTimeout = request.Inputs["Script Timeout (min)"].AsInt16();

                URI = "http://" + hostName + ":" + portNumber.ToString() + "/wsman";
                // Example: domain CORP and user svc give CORP\svc; with an empty domain the result
                // is \svc, which is passed on as is.
                account = domainName + "\\" + userName;
 
                writehostInclude = request.Inputs["Include Write-Host Script 01 Data Output"].AsBoolean();

                // One instance serves every ExecutePS call in this method, up to six per run.
                PSConnectAndExecute psConnect = new PSConnectAndExecute();

                #region Rework PS Script 01 & Execute with writehost data returned
                // PS Script 01 - Rework & Execute writehost, if instructed

                if(writehostInclude){
                    // The check below is a case-insensitive search, so Write-Host and WRITE-HOST
                    // both match. If the text has neither, no extra run happens and neither
                    // Write-Host output is published, even though the option is true.
                    List<String> psResultWriteHost=new List<string>();
                    String psScript01writehost="";
                    int psResultWriteHostCount = 0;
                    // if the PS Script includes the 'write-host' test replacing with the '$writehost=' pattern
                    if (PSScript01.IndexOf("write-host", StringComparison.CurrentCultureIgnoreCase) >= 0)
                    {
                        // executing the replacement method inside the PSConnectAndExecute.cs class file
                        psScript01writehost = psConnect.WriteHostPS(PSScript01);
                        // execute the PS w/ writehost replacement
                        psResultWriteHost = psConnect.ExecutePS(authenticationMethod, URI, account, password, psScript01writehost, connectionTimeout, scriptTimeout);
                        // if results, build result information and insert into filtering mechanisms for writehost
                        IEnumerable<WriteHostResultDataAdapter> writehostResults = GetWriteHostResultInfo(psResultWriteHost);
                        // GetWriteHostResultInfo is an iterator, so its adapter objects are only
                        // created while PublishRange enumerates them; the value PublishRange
                        // returns is what gets published as the count.
                        psResultWriteHostCount = response.WithFiltering().PublishRange(writehostResults);
                        // send related information outside of filtering
                        response.Publish("PS Script 01 (with Write-Host)", psScript01writehost);
                        // On this path Script 01 is executed twice: once here with the reworked
                        // text, and again unmodified near the end of this method.
                        response.Publish("PS Execution 01 Result (with Write-Host) Count", psResultWriteHostCount);
                    }
                }

                
                #endregion

                #region PS Script 02
                // PS Script 02 execution
                psScript02 = request.Inputs["PS Script 02"].AsString();
                // An empty string skips the script; any non-empty text, even whitespace alone, is
                // sent to the remote host.
                if (psScript02.Length > 0)
                {
                    List<String> psExecutionResults02=new List<string>();
                    int psResultCount02 = 0;
                    // execute script 02 & return results
                    psExecutionResults02 = psConnect.ExecutePS(authenticationMethod, URI, account, password, psScript02, connectionTimeout, scriptTimeout);
                    // The sequence is lazy; its adapters are built only as PublishRange walks the
                    // list.
                    IEnumerable<PSResultDataAdapter02> psResults02 = GetPSResultInfo02(psExecutionResults02);
                    // create global results and insert inside the filtering mechanism
                    psResultCount02 = response.WithFiltering().PublishRange(psResults02);
                    // send related information outside the filtering mechanisms
                    response.Publish("PS Script 02", psScript02);
                    response.Publish("PS Execution 02 Result Count", psResultCount02);
                }
                #endregion

                #region PS Script 03
                // PS Script 03 execution
                psScript03 = request.Inputs["PS Script 03"].AsString();
                // Same pattern as Script 02, with its own adapter type, so its rows are published
                // under its own output and filter name.
                if (psScript03.Length > 0)
                {
                    List<String> psExecutionResults03=new List<string>();
                    int psResultCount03 = 0;
                    // execute script 03 & return results
                    psExecutionResults03 = psConnect.ExecutePS(authenticationMethod, URI, account, password, psScript03, connectionTimeout, scriptTimeout);
                    IEnumerable<PSResultDataAdapter03> psResults03 = GetPSResultInfo03(psExecutionResults03);
                    // create global results and insert inside the filtering mechanism
                    psResultCount03 = response.WithFiltering().PublishRange(psResults03);
                    // send related information outside the filtering mechanisms
                    response.Publish("PS Script 03", psScript03);
                    response.Publish("PS Execution 03 Result Count", psResultCount03);
                }
                #endregion

                #region PS Script 04
                // PS Script 04 execution
                psScript04 = request.Inputs["PS Script 04"].AsString();
                // Same pattern as Script 02, using the Script 04 adapter type and outputs.
                if (psScript04.Length > 0)
                {
                    List<String> psExecutionResults04=new List<string>();
                    int psResultCount04 = 0;
                    // execute script 04 & return results
                    psExecutionResults04 = psConnect.ExecutePS(authenticationMethod, URI, account, password, psScript04, connectionTimeout, scriptTimeout);
                    IEnumerable<PSResultDataAdapter04> psResults04 = GetPSResultInfo04(psExecutionResults04);
                    // create global results and insert inside the filtering mechanism
                    psResultCount04 = response.WithFiltering().PublishRange(psResults04);
                    // send related information outside the filtering mechanisms
                    response.Publish("PS Script 04", psScript04);
                    response.Publish("PS Execution 04 Result Count", psResultCount04);
                }
                #endregion

                #region PS Script 05
                // PS Script 05 execution
                psScript05 = request.Inputs["PS Script 05"].AsString();
                // Same pattern as Script 02, using the Script 05 adapter type and outputs.
                if (psScript05.Length > 0)
                {
                    List<String> psExecutionResults05=new List<string>();
                    int psResultCount05 = 0;
                    // execute script 05 & return results
                    psExecutionResults05 = psConnect.ExecutePS(authenticationMethod, URI, account, password, psScript05, connectionTimeout, scriptTimeout);
                    IEnumerable<PSResultDataAdapter05> psResults05 = GetPSResultInfo05(psExecutionResults05);
                    // create global results and insert inside the filtering mechanism
                    psResultCount05 = response.WithFiltering().PublishRange(psResults05);
                    // send related information outside the filtering mechanisms
                    response.Publish("PS Script 05", psScript05);
                    response.Publish("PS Execution 05 Result Count", psResultCount05);
                }
                #endregion

                #region PS Script 01 Create Global Variables with psResult01
                // getting results from the PS Script Execution
                psResultInfo01 = psConnect.ExecutePS(authenticationMethod, URI, account, password, PSScript01, connectionTimeout, scriptTimeout);
                    // Script 01 runs here, after the optional scripts, so its rows are published
                    // last; being required, it runs even when every optional input is empty.
                    IEnumerable<PSResultDataAdapter01> psResults01 = GetPSResultInfo01(psResultInfo01);
                // inside the filtering mechanism
                psResultCount01 = response.WithFiltering().PublishRange(psResults01);
                #endregion

                #region PS Script 01 Create Related Global Variables
                // These settings are published only after Script 01 has run without an exception;
                // the password is not among them.
                response.Publish("PS Script 01", PSScript01);
                response.Publish("Authentication Method", authenticationMethod);
                response.Publish("Host Name", hostName);
                response.Publish("Port Number", portNumber);
                response.Publish("Domain Name", domainName);
                response.Publish("User Name", userName);
                response.Publish("Connection Timeout (min)", connectionTimeout);
                response.Publish("Script Timeout (min)", scriptTimeout);
                response.Publish("URI", URI);
                response.Publish("Account", account);
                response.Publish("Include Write-Host Script 01 Data Output", writehostInclude);
                response.Publish("PS Execution 01 Result Count", psResultCount01);
                #endregion

            }
            catch
            {
                throw;
            }
        }

        #region PS Result Processing
        /// <summary>
        /// Create Filtering Mechanism for Script 01
        /// </summary>
        /// <param name="psResultInfo01"></param>
        /// <returns></returns>
        private IEnumerable<PSResultDataAdapter01> GetPSResultInfo01(List<String> psResultInfo01)
        {
            // Deferred: no adapter is built until the caller enumerates the sequence, and each
            // string yields exactly one adapter. The list must not be null, since foreach over
            // null throws.
            foreach (String resultLine01 in psResultInfo01)
            {
                yield return new PSResultDataAdapter01(resultLine01);
            }
        }

        /// <summary>
        /// Create Filtering Mechanism for Script 02
        /// </summary>
        /// <param name="psResultInfo02"></param>
        /// <returns></returns>
        private IEnumerable<PSResultDataAdapter02> GetPSResultInfo02(List<String> psResultInfo02)
        {
            // Same one-line-per-adapter wrapping as Script 01, using the Script 02 adapter type.
            foreach (String resultLine02 in psResultInfo02)
            {
                yield return new PSResultDataAdapter02(resultLine02);
            }
        }

        /// <summary>
        /// Create Filtering Mechanism for Script 03
        /// </summary>
        /// <param name="psResultInfo03"></param>
        /// <returns></returns>
        private IEnumerable<PSResultDataAdapter03> GetPSResultInfo03(List<String> psResultInfo03)
        {
            // Same wrapping, using the Script 03 adapter type.
            foreach (String resultLine03 in psResultInfo03)
            {
                yield return new PSResultDataAdapter03(resultLine03);
            }
        }

        /// <summary>
        /// Create Filtering Mechanism for Script 04
        /// </summary>
        /// <param name="psResultInfo04"></param>
        /// <returns></returns>
        private IEnumerable<PSResultDataAdapter04> GetPSResultInfo04(List<String> psResultInfo04)
        {
            // Same wrapping, using the Script 04 adapter type.
            foreach (String resultLine04 in psResultInfo04)
            {
                yield return new PSResultDataAdapter04(resultLine04);
            }
        }

        /// <summary>
        /// Create Filtering Mechanism for Script 05
        /// </summary>
        /// <param name="psResultInfo05"></param>
        /// <returns></returns>
        private IEnumerable<PSResultDataAdapter05> GetPSResultInfo05(List<String> psResultInfo05)
        {
            // Same wrapping, using the Script 05 adapter type.
            foreach (String resultLine05 in psResultInfo05)
            {
                yield return new PSResultDataAdapter05(resultLine05);
            }
        }

        /// <summary>
        /// Create Filtering Mechanism for WriteHost (Script 01)
        /// </summary>
        /// <param name="writehostResultInfo"></param>
        /// <returns></returns>
        private IEnumerable<WriteHostResultDataAdapter> GetWriteHostResultInfo(List<String> writehostResultInfo)
        {
            // Wraps each line from the reworked Script 01 run in its own adapter type, keeping
            // these rows apart from Script 01's normal rows.
            foreach (String resultWriteHost in writehostResultInfo)
            {
                yield return new WriteHostResultDataAdapter(resultWriteHost);
            }
        }
        #endregion
    }
}
