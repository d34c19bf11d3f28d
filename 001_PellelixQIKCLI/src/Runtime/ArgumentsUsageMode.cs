/*
 * Picks whether argument text is built for running or for published display.
 */
namespace Pellelix.QIK.CLI.Runtime
{
    public enum ArgumentsUsageMode
    {
        Execution,
        PublishedData
    }
}
