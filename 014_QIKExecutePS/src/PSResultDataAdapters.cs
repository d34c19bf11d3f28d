/*
 * Five data classes each take one string in their constructor and hand it back unchanged through a
 * read-only property tagged as a workflow output and filter. Four carry the results of numbered
 * scripts 01 to 04, and a fifth carries script 01 results that include Write-Host text. No state
 * is shared: each instance holds only its own string.
 */
using System.Management.Automation;
using System.Management.Automation.Runspaces;

using Pellelix.QuickIntegrationKit;

namespace QIK.ExecutePS
{
    /// <summary>
    /// Each adapter publishes one string as a named workflow output; the PellelixOutput name and the
    /// matching PellelixFilter name are what later steps see, so renaming either changes what those
    /// steps can bind to.
    /// </summary>
    [PellelixData]
    public class PSResultDataAdapter01
    {
        private string psExecutionResults01 = "";

        public PSResultDataAdapter01(string result)
        {
            // The string is stored as given, with no null check, so a null result replaces the
            // empty-string initializer and the output reads null.
            psExecutionResults01 = result;
        }

        /// <summary>
        /// Output and filter use the same label text, and each adapter has its own label. Adapters
        /// 02, 03 and 04 share the property name PSExecutionResults, so only these labels tell
        /// their values apart.
        /// </summary>
        [PellelixOutput("PS Execution 01 Results", Description = "Results from PS Script 01 Execution")]
        [PellelixFilter("PS Execution 01 Results")]
        public string PSExecutionResults01
        {
            get
            {
                return psExecutionResults01;
            }
        }
    }

    [PellelixData]
    internal class PSResultDataAdapter02
    {
        private string psExecutionResults02 = "";

        public PSResultDataAdapter02(string result)
        {
            psExecutionResults02 = result;
        }

        [PellelixOutput("PS Execution 02 Results", Description = "Results from PS Script 02 Execution")]
        [PellelixFilter("PS Execution 02 Results")]
        public string PSExecutionResults
        {
            get
            {
                return psExecutionResults02;
            }
        }
    }

    [PellelixData]
    internal class PSResultDataAdapter03
    {
        private string psExecutionResults03 = "";

        public PSResultDataAdapter03(string result)
        {
            psExecutionResults03 = result;
        }

        [PellelixOutput("PS Execution 03 Results", Description = "Results from PS Script 03 Execution")]
        [PellelixFilter("PS Execution 03 Results")]
        public string PSExecutionResults
        {
            get
            {
                return psExecutionResults03;
            }
        }
    }

    [PellelixData]
    internal class PSResultDataAdapter04
    {
        private string psExecutionResults04 = "";

        public PSResultDataAdapter04(string result)
        {
            psExecutionResults04 = result;
        }

        [PellelixOutput("PS Execution 04 Results", Description = "Results from PS Script 04 Execution")]
        [PellelixFilter("PS Execution 04 Results")]
        public string PSExecutionResults
        {
            get
            {
                return psExecutionResults04;
            }
        }
    }

    [PellelixData]
    public class WriteHostResultDataAdapter
    {
        private string writehostExecutionResults = "";

        public WriteHostResultDataAdapter(string result)
        {
            writehostExecutionResults = result;
        }

        /// <summary>
        /// This label adds only a suffix to the script 01 label, so both script 01 outputs stay
        /// distinct: one with Write-Host text and one without.
        /// </summary>
        [PellelixOutput("PS Execution 01 Results (with Write-Host)", Description = "Results from PS Script 01 Execution (with Write-Host in output)")]
        [PellelixFilter("PS Execution 01 Results (with Write-Host)")]
        public string WriteHostExecutionResults
        {
            get
            {
                return writehostExecutionResults;
            }
        }
    }

}
