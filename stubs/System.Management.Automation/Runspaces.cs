// Stand-in of System.Management.Automation.Runspaces (PowerShell hosting), which Mono lacks: only the
// members 014 calls. A WSMan "remote" runspace runs its scripts on this machine, so its host name
// must name this machine; the credential and authentication mechanism are taken but not checked.
using System.Linq;
using System.Net;
using System.Net.Sockets;

namespace System.Management.Automation.Runspaces
{
    public enum AuthenticationMechanism
    {
        Default,
        Basic,
        Negotiate,
        Kerberos
    }

    public class RunspaceConnectionInfo
    {
    }

    public sealed class WSManConnectionInfo : RunspaceConnectionInfo
    {
        public WSManConnectionInfo(Uri uri, string shellUri, PSCredential credential)
        {
            ComputerName = uri.Host;
        }

        public string ComputerName { get; private set; }
        public int OpenTimeout { get; set; }
        public int OperationTimeout { get; set; }
        public AuthenticationMechanism AuthenticationMechanism { get; set; }
        public AuthenticationMechanism ProxyAuthentication { get; set; }
    }

    public class Runspace
    {
        internal Runspace(RunspaceConnectionInfo connectionInfo) { ConnectionInfo = connectionInfo; }

        public RunspaceConnectionInfo ConnectionInfo { get; private set; }

        /// <summary>Checks that the host name resolves to this machine.</summary>
        public void Open()
        {
            var wsman = ConnectionInfo as WSManConnectionInfo;
            if (wsman == null) return;
            try
            {
                var local = Dns.GetHostAddresses(Dns.GetHostName());
                if (!Dns.GetHostAddresses(wsman.ComputerName).Any(a => IPAddress.IsLoopback(a) || local.Contains(a)))
                    throw new SocketException((int)SocketError.HostUnreachable);
            }
            catch (SocketException e)
            {
                throw new InvalidOperationException(string.Format(
                    "Connecting to remote server {0} failed with the following error message : {1}", wsman.ComputerName, e.Message));
            }
        }

        public void Close() { }
    }

    public static class RunspaceFactory
    {
        public static Runspace CreateRunspace(RunspaceConnectionInfo connectionInfo) { return new Runspace(connectionInfo); }
    }
}
