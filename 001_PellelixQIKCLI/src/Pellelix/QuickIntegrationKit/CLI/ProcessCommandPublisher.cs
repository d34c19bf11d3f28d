/*
 * Abstract base for outputs whose value comes from a finished process's result. Subclasses write
 * that value to the response in Publish.
 */
using Pellelix.QIK.CLI.Runtime;
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QuickIntegrationKit.CLI
{
    public abstract class ProcessCommandPublisher : PublishedData
    {
        protected ProcessCommandPublisher(string id, string displayName, string description)
            : base(id, displayName, description)
        {
        }

        public abstract void Publish(IPellelixResponse response, ProcessResultInfo result);
    }
}
