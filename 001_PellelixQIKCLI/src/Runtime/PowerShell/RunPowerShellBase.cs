/*
 * Runs the runtime argument text as a PowerShell script in a RunspaceInvoke and publishes what it
 * returns. Design declares a "Result" output before the base declarations. Execution publishes
 * every result's string form as one "Result" range. Then, for each non-null result, it publishes a
 * dictionary keyed by the display name of each ReadPowerShellProperty among the outputs, holding
 * that member's value. The "Command Line" output shows the published form of the arguments.
 */
using System.Collections;
using System.Collections.Generic;
using System.Management.Automation;
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QIK.CLI.Runtime.PowerShell
{
    public abstract class RunPowerShellBase : CommandBase
    {
        #region Pellelix Outputs

        [PellelixOutput("Command Line")]
        public string CommandLine { get { return PublishedArguments; } }

        #endregion 

        #region Construction

        protected RunPowerShellBase(string rawArguments)
            : base(rawArguments)
        {
        }

        #endregion

        #region ISetup

        public override void Design(IPellelixDesigner designer)
        {
            designer
                .AddOutput("Result")
                .WithDescription("Result returned from Windows PowerShell");

            base.Design(designer);
        }

        #endregion

        #region DoExecute

        protected override void DoExecute(IPellelixResponse response)
        {
            using (var invoker = new RunspaceInvoke())
            {
                // Invoke returns a materialised collection, so the two publishing passes below can
                // enumerate it twice.
                var results = invoker.Invoke(RuntimeArguments);                

                PublishResults(response, results);
                PublishProperties(response, results);
            }
        }

        #region Private Helper Methods

        private static void PublishResults(IPellelixResponse response, IEnumerable<PSObject> results)
        {
            response.PublishRange("Result", GetResults(results));
        }

        private static IEnumerable<string> GetResults(IEnumerable<PSObject> results)
        {
            // Null results become empty strings, so the range keeps one entry per result.
            foreach (var result in results) yield return (result == null) ? string.Empty : result.ToString();
        }

        private IEnumerable<ReadPowerShellProperty> PowerShellProperties
        {
            get
            {
                // Only ReadPowerShellProperty items are kept; other published data in the outputs
                // is skipped.
                foreach (var item in _outputs)
                    if (item is ReadPowerShellProperty)
                        yield return item as ReadPowerShellProperty;
            }
        }

        private void PublishProperties(IPellelixResponse response, IEnumerable<PSObject> results)
        {
            // One dictionary is published per non-null result. A result with none of the requested
            // members still publishes an empty dictionary.
            foreach (var result in results) if (result != null) response.Publish(GetPropertyData(result));
        }

        private IDictionary GetPropertyData(PSObject result)
        {
            var properties = new Dictionary<string, string>();
            foreach (var property in PowerShellProperties)
            {
                var member = result.Members[property.PropertyName];
                // Members missing from a result are left out. Two items with the same display name
                // make Add throw ArgumentException.
                if (member != null) properties.Add(property.DisplayName, GetValueFrom(member));
            }
            return properties;
        }

        private static string GetValueFrom(PSMemberInfo memberInfo)
        {
            if (memberInfo.Value != null) return memberInfo.Value.ToString();
            // A member that exists but holds null is published as the text "null", unlike a
            // missing member, which is left out.
            return "null";
        }

        #endregion

        #endregion
    }
}
