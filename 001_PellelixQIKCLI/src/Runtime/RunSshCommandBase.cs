/*
 * Runs a command on a remote host through an SSH client executable found under the common program
 * files folder. The arguments are the SshConfiguration options followed by the base arguments. The
 * configuration is created with defaults and can be replaced through the Configuration property.
 */
using System.IO;

namespace Pellelix.QIK.CLI.Runtime
{
    public abstract class RunSshCommandBase : ProcessCommandBase
    {
        #region Fields

        private SshConfiguration _configuration;

        #endregion

        #region Constructors

        public RunSshCommandBase(string rawArguments) :
            base(SshClient, rawArguments)
        {
            _configuration = new SshConfiguration();
        } 

        #endregion

        #region SSH Inputs

        [QuickIntegrationKit.PellelixConfiguration]
        public SshConfiguration Configuration
        {
            get { return _configuration; }
            set { _configuration = value; }
        }

        #endregion

        #region Private Helper Methods

        private static string SshClient
        {
            get {
                return Path.Combine(
                    System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonProgramFiles),
                    @"Pellelix Software\Pellelix Integration Server\Extensions\Support\SSH\opsshclient.exe");
            }
        }

        protected override string GetArguments(ArgumentsUsageMode mode)
        {
            // The mode passes through to the configuration, so published text shows a masked
            // password while execution text carries the real one.
            return string.Format("{0} {1}", _configuration.GetCommandLine(mode), base.GetArguments(mode));
        } 

        #endregion
    }
}
