/*
 * Settings record declared to Pellelix through attributes and shared by the four objects through
 * their Settings property. Properties marked PellelixInput can be configured, and those also
 * marked PellelixOutput are published. The deploy object uses the script count, and the XML object
 * uses the file flag and the output count. The password is an input only, and it is
 * password-protected.
 */
using Pellelix;
using Pellelix.QuickIntegrationKit;

namespace OISMSSQL
{
    /// <summary>
    /// Implements Settings for MSSQL Connections for OIS Pellelix Objects
    /// </summary>
    [PellelixData("MSSQL Connection Settings")]
    public class MSSQLConnectionSettings
    {
        private string sqlServerName = "";
        private string sqlServerDatabase = "";
        /// <summary>
        /// The field starts false, but the input's Default is true, so a newly configured object
        /// uses a trusted connection.
        /// </summary>
        private bool sqlTrustedConnection = false;
        private string sqlUserID = "";
        private string sqlPassword = "";
        /// <summary>
        /// The field starts at 0, while the input defaults to 10, which gives two-digit slot
        /// numbers.
        /// </summary>
        private int sqlScriptCount;
        private bool xmlFileOutput;
        private int xmlOutputCount;

        [PellelixOutput("SQL Trusted Connection")]
        [PellelixInput("SQL Trusted Connection", Default = true)]
        public bool SQLTrustedConnection
        {
            get { return sqlTrustedConnection; }
            set { this.sqlTrustedConnection = value; }
        }

        [PellelixOutput("SQL Server Name")]
        [PellelixInput("SQL Server Name")]
        public string SQLServerName
        {
            get { return sqlServerName; }
            set { this.sqlServerName = value; }
        }

        [PellelixInput("SQL Server Database")]
        [PellelixOutput("SQL Server Database")]
        public string SQLServerDatabase
        {
            get { return sqlServerDatabase; }
            set { this.sqlServerDatabase = value; }
        }

        [PellelixInput("SQL User ID")]
        [PellelixOutput("SQL User ID")]
        public string SQLUserID
        {
            get { return sqlUserID; }
            set { this.sqlUserID = value; }
        }

        /// <summary>
        /// Has no PellelixOutput attribute, so unlike the other connection values it is never
        /// published as a setting.
        /// </summary>
        [PellelixInput("SQL Password", PasswordProtected = true)]
        public string SQLPassword
        {
            get { return sqlPassword; }
            set { this.sqlPassword = value; }
        }

        [PellelixOutput("SQL Script Count")]
        [PellelixInput("SQL Script Count", Default = 10)]
        public int SQLScriptCount
        {
            get { return sqlScriptCount; }
            set { this.sqlScriptCount = value; }
        }

        /// <summary>
        /// Decides whether the XML object adds file inputs and writes files.
        /// </summary>
        [PellelixInput("XML File Output", Default = false)]
        [PellelixOutput("XML File Output")]
        public bool XMLFileOutput
        {
            get { return xmlFileOutput; }
            set { this.xmlFileOutput = value; }
        }

        /// <summary>
        /// Number of query slots in the XML object, which also sets the width of its zero-padded
        /// slot prefix.
        /// </summary>
        [PellelixOutput("XML Output Count")]
        [PellelixInput("XML Output Count", Default = 10)]
        public int XMLOutputCount
        {
            get { return xmlOutputCount; }
            set { this.xmlOutputCount = value; }
        }

    }
}
