namespace MultiServerWMIQuery
{
    using System.Management;
    using Pellelix;
    using Pellelix.QuickIntegrationKit;
    

    [PellelixData("WMI Settings")]
    public class WMISettings
    {

        /// <summary>
        /// The field starts true while the input's declared default is false.
        /// </summary>
        private bool impersonate = true;
        
        [PellelixInput("Impersonate", Default = false)]
        public bool Impersonate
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
        /// </summary>
        [PellelixInput("Functionality", Options = "WMI Query Results, Process Info, Process Counter", Default = "WMI Query Results")]
        public string Functionality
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
