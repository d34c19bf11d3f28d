/*
 * Runs a command line through the interpreter named by COMSPEC, with "/c" put before the base
 * arguments.
 */
using Pellelix.QuickIntegrationKit;
using Pellelix.QuickIntegrationKit.CLI;

namespace Pellelix.QIK.CLI.Runtime
{
    public abstract class RunCommandBase : ProcessCommandBase
    {
        #region Constructors

        protected RunCommandBase(string commandLine) :
            base(System.Environment.GetEnvironmentVariable("COMSPEC"), commandLine)
        {
        }              

        #endregion

        #region Protected Helper Methods

        protected override string GetArguments(ArgumentsUsageMode mode)
        {
            // For example, base arguments "dir C:\" become "/c dir C:\".
            return string.Format("/c {0}", base.GetArguments(mode));
        }

        #endregion
    }
}
