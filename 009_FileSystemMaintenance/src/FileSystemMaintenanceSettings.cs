/*
 * Holds the configuration that the maintenance object copies in SetSettings before both Design and
 * Execute. It sets which functional mode builds the fields, whether matches are deleted or only
 * reported, whether paths go through a named remote server, and how many numbered directory fields
 * are offered.
 */
using System.ComponentModel;
using Pellelix.QuickIntegrationKit;

namespace FileSystemMaintenance
{
	#region Settings

	[
		PellelixData("File System Maintenance Settings"),
	]

	public class FileSystemMaintenanceSettings
	{

		#region Functionality

		/// <summary>
		/// Compared by exact text. Execute treats any value other than "File and Directory
		/// Maintenance" as the footprint mode, which starts numbering at field 07.
		/// </summary>
		string functionality = "";

		[
			PellelixInput("Functionality", Options = "File and Directory Maintenance, OIS Footprint Maintenance", Default = "File and Directory Maintenance"),
			PellelixOutput("Functionality", Description = "File and Directory Maintenance or OIS Footprint Maintenance based on Configuration")
		]

		public string Functionality
		{
			get { return functionality; }
			set { functionality = value; }
		}

		#endregion

		#region Mode

		/// <summary>
		/// Only the exact value "Delete" turns on deletion; any other value just reports the
		/// matches.
		/// </summary>
		string mode = "";

		[
			PellelixInput("Mode", Options = "Report, Delete", Default = "Report"),
			PellelixOutput("Mode", Description = "Report or Delete based on Configuration"),
		]

		public string Mode
		{
			get { return mode; }
			set { mode = value; }
		}

		#endregion
		
		#region RemoteServer

		/// <summary>
		/// When true, Design adds a "Remote Server Name" input; otherwise Execute uses "localhost"
		/// in the UNC paths.
		/// </summary>
		bool remoteServer = false;

		[
			PellelixInput("Remote Server", Default = false),
			PellelixOutput("Remote Server", Description = "True/False whether Maintenance is to be executed on a Remote Server"),
		]

		public bool RemoteServer
		{
			get { return remoteServer; }
			set { remoteServer = value; }
		}

		#endregion

		#region FileDirFieldCount

		/// <summary>
		/// Also sets the zero-pad width of field numbers: its digit count, but at least 2. For
		/// example, 10 gives fields "01" to "10", and 5 gives "01" to "05".
		/// </summary>
		int fileDirFieldCount;

		[
			PellelixInput("File Directory Field Count", Default = 10),
			PellelixOutput("File Directory Field Count", Description = "Field Count for File Directories Maintained"),
		]

		public int FileDirCount
		{
			get { return fileDirFieldCount; }
			set { fileDirFieldCount = value; }
		}

		#endregion

		#region SubDirFieldCount

		/// <summary>
		/// Padded the same way; a value below the mode's first field number adds no extra
		/// subdirectory fields.
		/// </summary>
		int subDirFieldCount;

		[
			PellelixInput("Subdirectory Directory Field Count", Default = 10),
			PellelixOutput("Subdirectory Directory Field Count", Description = "Field Count for Subdirectory Directories Maintained"),
		]

		public int SubDirFieldCount
		{
			get { return subDirFieldCount; }
			set { subDirFieldCount = value; }
		}

		#endregion

	}

	#endregion

}
