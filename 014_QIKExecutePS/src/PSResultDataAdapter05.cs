/*
 * Wraps one result line from PS Script 05 so the platform can publish it as filterable data.
 */
using Pellelix.QuickIntegrationKit;

namespace QIK.ExecutePS
{
    [PellelixData]
    internal class PSResultDataAdapter05
    {
        private string psExecutionResults05 = "";
        public PSResultDataAdapter05(string result)
        {
            psExecutionResults05 = result;
        }

        /// <summary>
        /// The property is read-only; the line is fixed once the constructor has run.
        /// </summary>
        [PellelixOutput("PS Execution 05 Results", 
            Description = "Results from PS Script 05 Execution")]
        [PellelixFilter("PS Execution 05 Results")]
        public string PSExecutionResults
        {
            get 
            { 
                return psExecutionResults05; 
            }
        }
    }
}
