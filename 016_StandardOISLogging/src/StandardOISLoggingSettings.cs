/*
 * Holds the SQL connection and file-output options that the Start, Success and Get Log Data
 * objects take as their Settings; each property is a designer input that those objects'
 * SetSettings copies into working fields before Design or Execute.
 */
using System;
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace StandardOISLogging
{
    [PellelixData("Standard OIS Logging Settings")]
    public class StandardOISLoggingSettings
    {
        #region Properties

        #region SQLTrustedConnection

        /// <summary>
        /// The initializer matches Default = true on the input, so an unconfigured object starts
        /// with a trusted connection.
        /// </summary>
        private bool sqlTrustedConnection = true;

        [PellelixInput("SQL Trusted Connection", Default = true)]
        [PellelixOutput("SQL Trusted Connection", Description = "True/False if Trusted Connection was used to Authenticate")]
        public bool SQLTrustedConnection
        {
            get { return sqlTrustedConnection; }
            set { sqlTrustedConnection = value; }
        }

        #endregion SQLTrustedConnection

        #region SQLServerName

        /// <summary>
        /// Passed unchecked as the server argument of each GetSQLResults call, as the database name
        /// below is.
        /// </summary>
        private String sqlServerName = "";

        [PellelixOutput("SQL Server Name", Description = "Name SQL Server Connected to")]
        [PellelixInput("SQL Server Name")]
        public String SQLServerName
        {
            get { return sqlServerName; }
            set { sqlServerName = value; }
        }

        #endregion SQLServerName

        #region SQLServerDatabase

        private String sqlServerDatabase = "";

        [PellelixInput("SQL Server Database")]
        [PellelixOutput("SQL Server Database", Description = "Name SQL Database Connected to")]
        public String SQLServerDatabase
        {
            get { return sqlServerDatabase; }
            set { sqlServerDatabase = value; }
        }

        #endregion SQLServerDatabase

        #region SQLUserID

        /// <summary>
        /// Passed to GetSQLResults together with the password and the trusted flag; nothing in
        /// these objects chooses between them based on that flag.
        /// </summary>
        private String sqlUserID = "";

        [PellelixOutput("SQL User ID", Description = "SQL Server User ID if Trusted Connection was not used")]
        [PellelixInput("SQL User ID")]
        public String SQLUserID
        {
            get { return sqlUserID; }
            set { sqlUserID = value; }
        }

        #endregion SQLUserID

        #region SQLPassword

        private String sqlPassword = "";

        /// <summary>
        /// Input only, with PasswordProtected set. Unlike the other settings it has no
        /// PellelixOutput, so it is never published.
        /// </summary>
        [PellelixInput("SQL Password", PasswordProtected = true)]
        public String SQLPassword
        {
            get { return sqlPassword; }
            set { sqlPassword = value; }
        }

        #endregion SQLPassword

        #region FileSystemLogging

        /// <summary>
        /// Defaults to true, so Design adds the log folder input and Execute writes row files
        /// unless this is switched off.
        /// </summary>
        private bool fileSystemOutputEnabled = true;

        [PellelixInput("File System Output Enabled", Default = true)]
        [PellelixOutput("File System Output Enabled", Description = "True/False if the File System Output is Enabled")]
        public bool FileSystemOutputEnabled
        {
            get { return fileSystemOutputEnabled; }
            set { fileSystemOutputEnabled = value; }
        }

        #endregion FileSystemLogging

        #endregion Properties


    }
}
