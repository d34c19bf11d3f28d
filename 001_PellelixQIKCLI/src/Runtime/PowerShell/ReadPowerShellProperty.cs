/*
 * Published data item that carries a PowerShell member name. RunPowerShellBase looks that member
 * up on each result object and publishes its value under this item's display name.
 */
using System.Management.Automation;
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QIK.CLI.Runtime.PowerShell
{
    public class ReadPowerShellProperty : PublishedData
    {
        private readonly string _propertyName;

        public ReadPowerShellProperty(string id, string displayName, string description, string propertyName) : 
            base(id, displayName, description)
        {            
            _propertyName = propertyName;
        }

        public string PropertyName { get { return _propertyName; } }
    }
}
