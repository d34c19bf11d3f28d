using System;
using System.Management;
using Pellelix;
using Pellelix.QuickIntegrationKit;

namespace MultiServerWMIQuery
{
    [PellelixSerializable()]
    [PellelixData("WMI Settings")]
    public class WMISettings
    {

        /// <summary>
        /// The field starts true while the input's declared default is false.
        /// </summary>
        private bool impersonate = true;
        
        /// <summary>
        /// Impersonate chooses between the caller's identity and explicit Username/Password inputs.
        /// </summary>
        [PellelixSerializable]
        [PellelixInput("Impersonate", Default = false)]
        public Boolean Impersonate
        {
            get
            {
                return impersonate;
            }
            set
            {
                impersonate = value;
            }
        }

        private string functionality = "";

        /// <summary>
        /// Functionality is kept as free text, so a value outside these options is stored
        /// unchanged.
        /// Must be one of the exact strings matched in MultiServerWMI's switches; any other value
        /// adds no mode-specific inputs or outputs.
        /// </summary>
        [PellelixSerializable]
        [PellelixInput("Functionality", Options = "WMI Query Results, Process Info, Process Counter", Default = "WMI Query Results")]
        public String Functionality
        {
            get
            {
                return functionality;
            }
            set
            {
                functionality = value;
            }
        }
    }
}
