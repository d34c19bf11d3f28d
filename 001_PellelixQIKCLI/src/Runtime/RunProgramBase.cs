/*
 * Forwards a file name and raw argument string unchanged to ProcessCommandBase.
 */
namespace Pellelix.QIK.CLI.Runtime
{
    public class RunProgramBase : ProcessCommandBase
    {
        public RunProgramBase(string fileName, string rawArguments) : base(fileName, rawArguments) { }
    }
}
