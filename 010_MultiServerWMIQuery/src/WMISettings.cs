using System;
using Pellelix.QuickIntegrationKit;

namespace MultiServerWMIQuery
{
    [PellelixSerializable()]
    public class WMISettings
    {
        /// <summary>
        /// Impersonate chooses between the caller's identity and explicit Username/Password inputs.
        /// </summary>
        [PellelixSerializable]
        public Boolean Impersonate { get; set; }

        /// <summary>
        /// Must be one of the exact strings matched in MultiServerWMI's switches; any other value
        /// adds no mode-specific inputs or outputs.
        /// </summary>
        [PellelixSerializable]
        public String Functionality { get; set; }
    }
}
