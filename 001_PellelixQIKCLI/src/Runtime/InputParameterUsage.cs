/*
 * Two usages for an input parameter: command argument or environment variable.
 */
namespace Pellelix.QIK.CLI.Runtime
{
    public enum InputParameterUsage
    {        
        CommandArgument,        
        EnvironmentVariable,        
    }
}
