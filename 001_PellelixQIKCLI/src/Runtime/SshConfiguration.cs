/*
 * Holds SSH connection inputs and turns them into client options. Defaults are password mode, port
 * 22, empty strings and no key file. GetCommandLine always emits them in the order port, user,
 * password, optional key file, host. User, password and host go through QuoteArgument, which
 * follows the Windows rules for splitting a command line into arguments, so each value reaches the
 * client as exactly one argument.
 */
using System;
using System.Text;
using Pellelix.QuickIntegrationKit;
using System.IO;

namespace Pellelix.QIK.CLI.Runtime
{
    public enum AuthenticationMode
    {
        PublicKey,
        Password
    }

    [PellelixData("SSH Configuration")]
    public class SshConfiguration
    {
        #region Fields

        private AuthenticationMode _authenticationMode;
        private string _hostName;
        private string _userName;
        private FileInfo _keyFile;
        private string _password;        
        private int _port;

        #endregion

        #region Constructors

        public SshConfiguration()
        {
            _authenticationMode = AuthenticationMode.Password;
            _hostName = string.Empty;
            _userName = string.Empty;
            _keyFile = null;
            _password = string.Empty;            
            _port = 22;
        }

        #endregion
        
        #region Inputs

        [PellelixInput]
        public string HostName
        {
            get { return _hostName; }
            set { _hostName = value; }
        }

        [PellelixInput(Default="22")]
        public int Port
        {
            get { return _port; }
            set { _port = value; }
        }

        [PellelixInput]
        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }

        [PellelixInput("Authentication Mode", Default="Password")]
        public AuthenticationMode AuthenticationMode
        {
            get { return _authenticationMode; }
            set { _authenticationMode = value; }
        }

        [PellelixInput("Password/Passphrase", PasswordProtected = true)]
        public string Password
        {
            get { return _password; }
            set { _password = value; }
        }

        [PellelixInput("Key File")]
        public FileInfo KeyFile
        {
            get { return _keyFile; }
            set { _keyFile = value; }
        }

        #endregion

        #region Public Helper Methods

        public string GetCommandLine(ArgumentsUsageMode mode)
        {
            var commandLine = new StringBuilder();
            commandLine.AppendFormat("-P {0}", Port);
            commandLine.AppendFormat(" -l {0}", QuoteArgument(UserName));
            // -pw is emitted in both modes, including PublicKey mode; published text always shows
            // five asterisks instead of the value.
            commandLine.AppendFormat(" -pw {0}", (mode.Equals(ArgumentsUsageMode.Execution)) ? QuoteArgument(Password) : "*****");
            if (_authenticationMode.Equals(AuthenticationMode.PublicKey))
                commandLine.AppendFormat(" -i \"{0}\"", (KeyFile == null) ? string.Empty : KeyFile.FullName);
            commandLine.AppendFormat(" {0}", QuoteArgument(HostName));
            return commandLine.ToString();
        }

        private static string QuoteArgument(string value)
        {
            // Null is treated as empty, and empty becomes "" so the argument still takes its
            // position.
            if (value == null) value = string.Empty;
            // Values with no whitespace or quote pass unchanged, for example admin.
            if (value.Length > 0 && value.IndexOfAny(new[] { ' ', '\t', '\n', '\v', '"' }) < 0) return value;
            var quoted = new StringBuilder("\"");
            int backslashes = 0;
            foreach (var c in value)
            {
                // Backslashes are held back because their meaning depends on the character that
                // follows them.
                if (c == '\\') { backslashes++; continue; }
                // Before a quote, the backslashes are doubled and one more escapes the quote, so
                // a\"b becomes a\\\"b inside the quotes; elsewhere they stay literal.
                quoted.Append('\\', (c == '"') ? backslashes * 2 + 1 : backslashes);
                quoted.Append(c);
                backslashes = 0;
            }
            // Trailing backslashes are doubled so the closing quote is not escaped, for example
            // C:\my dir\ becomes "C:\my dir\\".
            quoted.Append('\\', backslashes * 2);
            quoted.Append('"');
            return quoted.ToString();
        }

        #endregion
    }
}
