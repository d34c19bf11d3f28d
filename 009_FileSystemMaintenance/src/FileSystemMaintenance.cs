using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace FileSystemMaintenance
{

	[
	PellelixObject("File System Maintenance", Description = "Maintain the File System in Multiple Locations; 2 Functional Modes: File and Directory Maintenance and OIS Footprint Maintenance. Also has the ability to simply Report or Delete and Report the Files and Directories matching the filter criteria.")
	]

	public class FileSystemMaintenance : IPellelixObject
	{

		#region Settings

		/// <summary>
		/// Bound by the integration kit; SetSettings copies its values into the fields below before
		/// they are used.
		/// </summary>
		FileSystemMaintenanceSettings settings;

		bool remoteServer;
		bool delete;
		int fileDirFieldCount;
		int subDirFieldCount;
		int fileDirPadValue;
		int subDirPadValue;

		[
			PellelixConfiguration,
			PellelixOutput
		]

		public FileSystemMaintenanceSettings Settings
		{
			get { return settings; }
			set { settings = value; }
		}

		//Method to set the Settings Data for the Site
		public void SetSettings()
		{
			// Assigns to the field declared in the Execute region, which Design and Execute both
			// compare against exact option strings.
			functionality	= settings.Functionality;
			//If the Mode is "Delete" change the delete boolean variable from its default value of False to True.
			if (settings.Mode == "Delete")
			{
				// Nothing resets delete to false, so once Mode is "Delete" it stays true for the
				// life of this instance.
				delete = true;
			}
			remoteServer 	= settings.RemoteServer;
			fileDirFieldCount = settings.FileDirCount;
			subDirFieldCount = settings.SubDirFieldCount;

			//Set the Pad Values to use for the Counter Lists
			fileDirPadValue = fileDirFieldCount.ToString().Length;
			// Padding is at least two digits so the generated names line up with the "01".."06"
			// keys; a count of 10 gives 2, and 100 gives 3 ("File Directory 007").
			if (fileDirPadValue == 1)
			{
				fileDirPadValue = fileDirPadValue + 1;
			}
			subDirPadValue = subDirFieldCount.ToString().Length;
			if (subDirPadValue == 1)
			{
				subDirPadValue = subDirPadValue + 1;
			}
		}

		//Method to Populate the AgeRetentionFilter and FileTypeFilter Variables and Dictionaries/Lists and Directory Variables
		public void PopulateLists()
		{
			//Age Retention Filter Options for the Retention Days
			ageRetentionFilter.Add("(no age filter)");
			ageRetentionFilter.Add("is less than");
			ageRetentionFilter.Add("is more than");

			//File Type Filter Extension List being Set
			fileTypeFilter.Add("*.*");
			fileTypeFilter.Add("*.log");
			fileTypeFilter.Add("*.txt");
			fileTypeFilter.Add("*.sql");
			fileTypeFilter.Add("*.csv");
			fileTypeFilter.Add("*.rtf");
			fileTypeFilter.Add("*.doc");
			fileTypeFilter.Add("*.wpd");
			fileTypeFilter.Add("*.wps");
			fileTypeFilter.Add("*.xls");
			fileTypeFilter.Add("*.wks");
			fileTypeFilter.Add("*.dat");
			fileTypeFilter.Add("*.db");
			fileTypeFilter.Add("*.mdb");
			fileTypeFilter.Add("*.mdf");
			fileTypeFilter.Add("*.ldf");
			fileTypeFilter.Add("*.ppt");
			fileTypeFilter.Add("*.xml");
			fileTypeFilter.Add("*.bmp");
			fileTypeFilter.Add("*.jpg");
			fileTypeFilter.Add("*.jpeg");
			fileTypeFilter.Add("*.png");
			fileTypeFilter.Add("*.gif");
			fileTypeFilter.Add("*.tif");
			fileTypeFilter.Add("*.msg");
			fileTypeFilter.Add("*.vbs");
			fileTypeFilter.Add("*.py");
			fileTypeFilter.Add("*.asp");
			fileTypeFilter.Add("*.htm");
			fileTypeFilter.Add("*.html");
			fileTypeFilter.Add("*.output");
			fileTypeFilter.Add("*.output*");

			//Get the Program Files dir, being aware of 32-bit and 64-bit systems
			programFilesDir = em.ProgramFilesx86();
			//Set the Relative Paths to add to the Program Files dir for OIS default File and Directory Locations
			string actionServerMailAttachments = @"\Pellelix Software\Pellelix Integration Server\Client\Mail\Attachments";
			string actionServerMailMessages = @"\Pellelix Software\Pellelix Integration Server\Client\Mail\Messages";
			string managementServerLogs = @"\Pellelix Software\Pellelix Integration Server\Management Service\Logs";
			string actionServerLogs = @"\Pellelix Software\Pellelix Integration Server\Action Server\Logs";
			string clientLogs = @"\Pellelix Software\Pellelix Integration Server\Client\Logs";
			string dacLogs = @"\Common Files\Pellelix Software\Pellelix Integration Server\Shared\Logs";

			//Add the OIS Footprint (default) File and Directory Locations to the OIS File and Directories Dictionary
			oisFPFileDirs.Add("01 Action Server Logs", programFilesDir + actionServerLogs);
			oisFPFileDirs.Add("02 Management Server Logs", programFilesDir + managementServerLogs);
			oisFPFileDirs.Add("03 Client Logs", programFilesDir + clientLogs);
			oisFPFileDirs.Add("04 Mail Attachments", programFilesDir + actionServerMailAttachments);
			oisFPFileDirs.Add("05 Mail Messages", programFilesDir + actionServerMailMessages);
			oisFPFileDirs.Add("06 Database Logs", programFilesDir + dacLogs);
		}

		//Method to Generate the UNC Path for use when Accessing dirs on a Target Server
		public string GetUNCPath(string path, string serverName)
		{
			//Get the Working Path
			string localPath = path;

			//Get the Drive Letter of the Working Path
			string localPathDrive = localPath.Substring(0, 3);

			//Get the File/Directory Path of the Working Path
			string localPathFileDir = localPath.Substring(3, localPath.Length - 3);

			//Change the Drive Letter of the Working Path to the Admin Share Drive Letter
			localPathDrive = localPathDrive.ToLower().Replace(@":\", @"$\");

			//Build the Final UNCPath String
			localPath = @"\\" + serverName + @"\" + localPathDrive + localPathFileDir;

			//Return the UNC Path
			return (localPath);
		}

		#endregion

		#region Design

		/// <summary>
		/// Design and Execute must generate the same field names; both use the same start numbers,
		/// padding and dictionary keys.
		/// </summary>
		public void Design(IPellelixDesigner designer)
		{
			//Comfirm and Set the Settings for the PAF
			SetSettings();
			//Populate the Filter Lists for the PAF
			PopulateLists();
			
			//Declare the Field startCount Variables for Pre-Defined Fields
			int fileDirStartCount = 0;
			int subDirStartCount = 0;
			int fileDirUnCountStart = 0;
			int subDirUnCountStart = 0;

			#region Retention Filter Inputs

			designer.AddInput("Age Retention Filter").WithListBrowser(ageRetentionFilter);
			designer.AddInput("Age Retention Days");

			#endregion

			#region Pre-Defined Fields

			//Build the Pre-Defined Field Inputs

			if (functionality == "File and Directory Maintenance")
			{
				//Set the Field startCount Variables for Pre-Defined Fields
				fileDirStartCount = 2;
				subDirStartCount = 1;
				fileDirUnCountStart = 1;
				subDirUnCountStart = 1;

				//Convert the startCount variable to a string and then add the padding with leading 0s
				string paddedStartCount = startCount.ToString().PadLeft(fileDirPadValue, '0');

				//Add the File Directory and File Type Filter - these are Required
				designer.AddInput("File Directory " + paddedStartCount).WithFolderBrowser();
				designer.AddInput("File Directory " + paddedStartCount + " File Type Filter").WithListBrowser(fileTypeFilter);
			}

			//If the Functionality is OIS Footprint Maintenance build the rest of the fields for the rest of the File and Sub Directories
			else if (functionality == "OIS Footprint Maintenance")
			{
				//Set the Field startCount Variables for Pre-Defined Fields
				fileDirStartCount = 7;
				subDirStartCount = 2;
				fileDirUnCountStart = 7;
				subDirUnCountStart = 2;

				//foreach pellelix files and directory dictionary row build set the inputs and the outputs
				//the first three of these files are required by the PAF and thus need to have the data filled in
				foreach (KeyValuePair<string, string> kvp in oisFPFileDirs)
				{
					//Assign the Key (Name of File/Directory to be Maintained) and Value (Path of File/Directory to be Maintained) to Strings
					string fileDirKey = kvp.Key.ToString();
					string fileDirValue = kvp.Value.ToString();

					//The first three default OIS File/Directory Paths are required, the rest are marked not required
					//convert the string to a short to get the sort numeric value
					if (Convert.ToInt16(fileDirKey.Substring(0,2)) <= 3)
					{
						designer.AddInput("File Directory " + fileDirKey).WithDefaultValue(fileDirValue).WithFolderBrowser();
						designer.AddInput("File Directory " + fileDirKey + " File Type Filter").WithDefaultValue("*.log").WithListBrowser(fileTypeFilter);
					}
					else
					{
						designer.AddInput("File Directory " + fileDirKey).WithDefaultValue(fileDirValue).WithFolderBrowser().NotRequired();
						designer.AddInput("File Directory " + fileDirKey + " File Type Filter").WithDefaultValue("*.*").WithListBrowser(fileTypeFilter).NotRequired();
					}

					//Set the Output Fields for the PAF
					//We need to set these for _ALL_ of the possible outputs as DAC has some issues with things
					//We will only be using the data as based on the number of _FILLED_ inputs above
					designer.AddOutput("File Directory " + fileDirKey + " Name").AsString().WithDescription("Name of File Directory " + fileDirKey + " Maintained");
					designer.AddOutput("File Directory " + fileDirKey + " Path").AsString().WithDescription("Path of File Directory " + fileDirKey + " Maintained");
					designer.AddOutput("File Directory " + fileDirKey + " UNC Path").AsString().WithDescription("UNC Path of File Directory " + fileDirKey + " Maintained");
					designer.AddOutput("File Directory " + fileDirKey + " File Type Filter").AsString().WithDescription("File Type Filter used for File Directory " + fileDirKey + " Maintenance");
					designer.AddOutput("File Directory " + fileDirKey + " Results").AsString().WithDescription("Number of Files within File Directory " + fileDirKey + " Maintained");
				}
				//Set the OIS Subdirectory Field to the Program Files(x86) directory
				string oisFPSubDirs = @"\Pellelix Software\Pellelix Integration Server\Action Server\output";
				string paddedFormatSubDir = "Subdirectory Directory 01 Action Server Output";
				//Set the default for the OIS Subdirectory Path (after the UAC x86 dir)
				designer.AddInput(paddedFormatSubDir).WithDefaultValue(programFilesDir + oisFPSubDirs).WithFolderBrowser().NotRequired();
				//Set the Output Fields for the PAF
				designer.AddOutput(paddedFormatSubDir + " Name").AsString().WithDescription("Name of " + paddedFormatSubDir + " Maintained");
				designer.AddOutput(paddedFormatSubDir + " Path").AsString().WithDescription("Path of " + paddedFormatSubDir + " Maintained");
				designer.AddOutput(paddedFormatSubDir + " UNC Path").AsString().WithDescription("UNC Path of " + paddedFormatSubDir + " Maintained");
				designer.AddOutput(paddedFormatSubDir + " Results").AsString().WithDescription("Number of Subdirectories within " + paddedFormatSubDir + " Maintained");
			}
			#endregion

			#region Remaining Fields

			//Set the File Directory Field Count if the Field Count is less than the starting Number.  This validates we are not adding negative Fields
			if (fileDirFieldCount < fileDirStartCount)
			{
				fileDirFieldCount = (fileDirStartCount - 1);
			}

			//Set the Sub Directory Field Count if the Field Count is less than the starting Number.  This validates we are not adding negative Fields
			if (subDirFieldCount < subDirStartCount)
			{
				subDirFieldCount = (subDirStartCount - 1);
			}

			//Build the File Directory Inputs
			for (int i = fileDirStartCount; i <= fileDirFieldCount; i++)
			{
				//Convert the i variable to a string and then add the padding with leading 0s
				string paddedFormat = i.ToString().PadLeft(fileDirPadValue, '0');

				//Add the File Directory and File Type Filter - these are NOT Required
				designer.AddInput("File Directory " + paddedFormat).WithFolderBrowser().NotRequired();
				designer.AddInput("File Directory " + paddedFormat + " File Type Filter").WithListBrowser(fileTypeFilter).NotRequired();
			}

			//Build the Subdirectory Inputs
			for (int i = subDirStartCount; i <= subDirFieldCount; i++)
			{
				//Convert the i variable to a string and then add the padding with leading 0s
				string paddedFormat = i.ToString().PadLeft(subDirPadValue, '0');

				//Add the File Directory - these are NOT Required
				designer.AddInput("Subdirectory Directory " + paddedFormat).WithFolderBrowser().NotRequired();
			}

			//Build the Inputs for the Target Server
			if (remoteServer)
			{
				// This input exists only when Remote Server is set; Execute reads it under the
				// same condition.
				designer.AddInput("Remote Server Name").WithComputerBrowser();
			}

			//Build the Outputs for the Age Retention Filters
			designer.AddOutput("Age Retention Filter").AsString().WithDescription("Age Retention Filter Choice used in Filter");
			designer.AddOutput("Age Retention Days").AsString().WithDescription("Age Retention Days used in Filter");
			//Build the Output for the Target Server
			designer.AddOutput("Server Name").AsString().WithDescription("Name of the Target Server");
			//Build the Collated Data
			designer.AddCorellatedData(typeof(MaintInfoAdapter));
			//Build the Remaining Outputs
			for (int i = fileDirUnCountStart; i <= fileDirFieldCount; i++)
			{
				//Convert the i variable to a string and then add the padding with leading 0s
				string paddedFormat = i.ToString().PadLeft(fileDirPadValue, '0');

				//We need to set these for _ALL_ of the possible outputs as DAC has some issues with things
				//We will only be using the data as based on the number of _FILLED_ inputs above
				designer.AddOutput("File Directory " + paddedFormat + " Name").AsString().WithDescription("Name of File Directory " + paddedFormat + " Maintained");
				designer.AddOutput("File Directory " + paddedFormat + " Path").AsString().WithDescription("Path of File Directory " + paddedFormat + " Maintained");
				designer.AddOutput("File Directory " + paddedFormat + " UNC Path").AsString().WithDescription("UNC Path of File Directory " + paddedFormat + " Maintained");
				designer.AddOutput("File Directory " + paddedFormat + " File Type Filter").AsString().WithDescription("File Type Filter used for File Directory " + paddedFormat + " Maintenance");
				designer.AddOutput("File Directory " + paddedFormat + " Results").AsString().WithDescription("Number of Files within File Directory " + paddedFormat + " Maintained");
			}
			for (int i = subDirUnCountStart; i <= subDirFieldCount; i++)
			{
				//Convert the i variable to a string and then add the padding with leading 0s
				string paddedFormat = i.ToString().PadLeft(subDirPadValue, '0');

				//We need to set these for _ALL_ of the possible outputs as DAC has some issues with things
				//We will only be using the data as based on the number of _FILLED_ inputs above
				designer.AddOutput("Subdirectory Directory " + paddedFormat + " Name").AsString().WithDescription("Name of Subdirectory Directory " + paddedFormat + " Maintained");
				designer.AddOutput("Subdirectory Directory " + paddedFormat + " Path").AsString().WithDescription("Path of Subdirectory Directory " + paddedFormat + " Maintained");
				designer.AddOutput("Subdirectory Directory " + paddedFormat + " UNC Path").AsString().WithDescription("UNC Path of Subdirectory Directory " + paddedFormat + " Maintained");
				designer.AddOutput("Subdirectory Directory " + paddedFormat + " Results").AsString().WithDescription("Number of Subdirectories within Subdirectory Directory " + paddedFormat + " Maintained");
			}

			#endregion
		}
		#endregion Design
		
		#region Execute

		/// <summary>
		/// Resolves the Program Files folder and does the actual filtering and deletion.
		/// </summary>
		ExecuteMaintenance em = new ExecuteMaintenance();

		/// <summary>
		/// Set by SetSettings and read by both Design and Execute.
		/// </summary>
		string functionality = "";

		List<string> delFileDir = new List<string>();
		List<string> delSubDir = new List<string>();

		List<string> ageRetentionFilter = new List<string>();
		List<string> fileTypeFilter = new List<string>();

		Dictionary<string, string> oisFPFileDirs = new Dictionary<string, string>();

		/// <summary>
		/// Only used by Design for naming field 01.
		/// </summary>
		int startCount = 1;
		string programFilesDir = "";

		//Execute Method to do all the Work for the Maintenance
		public void Execute(IPellelixRequest request, IPellelixResponse response)
		{
			//Set the Settings Data for the PAF
			SetSettings();
			//Set the Filter Lists for the PAF
			PopulateLists();

			//Declare the Values to be returned for reporting and output
			Dictionary<string, object> values = new Dictionary<string, object>();
			string fileDirName = "";
			string fileDirPath = "";
			string fileDirUNCPath = "";
			int fileDirResults = 0;
			int fileDelCount = 0;
			int fileDirFieldCountTemp = 0;
			string paddedFormatFileDirFieldCount = "";
			string workingFileDir = "";
			string workingFileDelExt = "";
			string subDirName = "";
			string subDirPath = "";
			string subDirUNCPath = "";
			int subDirResults = 0;
			int subDelCount = 0;
			int subDirFieldCountTemp = 0;
			string paddedFormatSubDirFieldCount = "";
			string workingSubDir = "";
			string remoteServer = "";
			int fileDirStartCount = 0;
			int subDirStartCount = 0;
			string ageRetentionFilterUsed = "";
			int ageRetentionFilterDays = 0;

			//Set the Input Data for the Retention Filter
			ageRetentionFilterUsed = request.Inputs["Age Retention Filter"].AsString();
			if (ageRetentionFilterUsed != "(no age filter)")
			{
				// Read only when an age filter is chosen; otherwise the days stay 0 and are still
				// reported.
				ageRetentionFilterDays = request.Inputs["Age Retention Days"].AsInt16();
			}

			//Set the Fields to Work based on Functionality of the PAF
			if (functionality == "File and Directory Maintenance")
			{ 
				fileDirStartCount = 1;
				subDirStartCount = 1;
			}
			else
			{
				// Any functionality other than "File and Directory Maintenance" takes the
				// footprint numbering. The counts start at 6 and 1 for the prefilled fields.
				fileDirStartCount = 7;
				subDirStartCount = 2;
				fileDelCount = 6;
				subDelCount = 1;
			}

			//Count the number of File Directories Passed to the PAF
			for (int i = fileDirStartCount; i <= fileDirFieldCount; i++)
			{
				//Temporarily set the fileDirFieldCountTemp to i to test for filled fields; is not used other than temporarily
				fileDirFieldCountTemp = i;

				//Convert the fileDirFieldCountTemp variable to a string and then add the padding with leading 0s
				paddedFormatFileDirFieldCount = fileDirFieldCountTemp.ToString().PadLeft(fileDirPadValue, '0');

				//working File Directory to test if it is filled in with data
				workingFileDir = request.Inputs["File Directory " + paddedFormatFileDirFieldCount].AsString();

				//If the working File Directory Length is > 0 then increase the File Directory Field Count
				//This will always unconditionally increase once, at a min we will have one Directory, 
				//but not at a max as we will have multiple possibilities
				if (workingFileDir.Length > 0)
				{
					fileDelCount++;
				}
			}

			//Count the number of Subdirectory Directories Passed to the PAF
			for (int i = subDirStartCount; i <= subDirFieldCount; i++)
			{
				//Temporarily set the subDirFieldCountTemp to i to test for filled fields; is not used other than temporarily
				subDirFieldCountTemp = i;

				//Convert the subDirFieldCountTemp variable to a string and then add the padding with leading 0s
				paddedFormatSubDirFieldCount = subDirFieldCountTemp.ToString().PadLeft(subDirPadValue, '0');

				//working Subdirectory Directory to test if it is filled in with data
				workingSubDir = request.Inputs["Subdirectory Directory " + paddedFormatSubDirFieldCount].AsString();

				//If the working Subdirectory Directory Length is > 0 then increase the Subdirectory Directory Field Count
				//This will not always unconditionally increase once, at a min we will have zero Directories, 
				//but at a max as we will have multiple possibilities
				if (workingSubDir.Length > 0)
				{
					subDelCount++;
				}
			}

			//Set the Input Data for the Target Server
			if (this.remoteServer)
			{
				remoteServer = request.Inputs["Remote Server Name"].AsString();
			}
			else
			{
				// The UNC path for the local machine then goes through the "localhost" admin
				// share, such as \\localhost\c$\.
				remoteServer = "localhost";
			}

			#region Execute File and Directory Maintenance

			//Process the File Deletion for each of the Passed in File Directories; empty fields between them are skipped
			for (int i = fileDirStartCount; i <= fileDirFieldCount; i++)
			{
				//Convert the i variable to a string and then add the padding with leading 0s
				paddedFormatFileDirFieldCount = i.ToString().PadLeft(fileDirPadValue, '0');

				//Populate the File Directory name
				string workingFileDirName = "File Directory " + paddedFormatFileDirFieldCount;

				//Populate the File Directory Type Filter
				string fileDelExtName = "File Directory " + paddedFormatFileDirFieldCount + " File Type Filter";
				workingFileDelExt = request.Inputs[fileDelExtName].AsString();

				//Populate the File Directory
				workingFileDir = request.Inputs[workingFileDirName].AsString();
				if (workingFileDir.Length == 0) { continue; }
				
				//Populate the DirectoryInfo Object for the Local Files
				DirectoryInfo workFileDir = new DirectoryInfo(workingFileDir);

				//Set the Working Values for the Name of the File Directory
				fileDirName = workFileDir.Name;

				//Set the Values for the Local Path for the File Directory
				fileDirPath = workFileDir.FullName.ToString() + @"\";

				//Set the Values for the UNC Path for the File Directory
				fileDirUNCPath = GetUNCPath(workingFileDir, remoteServer) + @"\";

				//Populate the DirectoryInfo Object for the Remote Files
				DirectoryInfo localFileDir = new DirectoryInfo(fileDirUNCPath);

				//Populate the local datapoint results as a List of strings to publish
				//This List holds the results and then is filtered to the MaintInfoAdapter class for output
				List<string> fileDelResult = new List<string>();

				//Delete files from the local directories
				fileDelResult = em.DelFiles(delete, localFileDir, workingFileDelExt, ageRetentionFilterUsed, ageRetentionFilterDays);

				//Populate the IEnumerable local datapoint results
				IEnumerable<MaintInfoAdapter> fileDelString = GetMaintenanceResults(fileDelResult);
				// The number of published rows is the item count reported in this field's Results
				// output.
				fileDirResults = response.WithFiltering().PublishRange(fileDelString);

				//Publish the data to the designer
				values.Add("File Directory " + paddedFormatFileDirFieldCount + " Name", fileDirName);
				values.Add("File Directory " + paddedFormatFileDirFieldCount + " Path", fileDirPath);
				values.Add("File Directory " + paddedFormatFileDirFieldCount + " UNC Path", fileDirUNCPath);
				values.Add("File Directory " + paddedFormatFileDirFieldCount + " File Type Filter", workingFileDelExt);
				values.Add("File Directory " + paddedFormatFileDirFieldCount + " Results", fileDirResults);
			}
			#endregion

			#region Execute Subdirectory Maintenance

			//Process the Folder Deletion for each of the Passed in Subdirectories; empty fields between them are skipped
			for (int i = subDirStartCount; i <= subDirFieldCount; i++)
			{
				//Convert the i variable to a string and then add the padding with leading 0s
				paddedFormatSubDirFieldCount = i.ToString().PadLeft(subDirPadValue, '0');

				//Populate the Subdirectory Directory name
				string workingSubDirName = "Subdirectory Directory " + paddedFormatSubDirFieldCount;

				//Populate the Subdirectory Directory
				workingSubDir = request.Inputs[workingSubDirName].AsString();
				if (workingSubDir.Length == 0) { continue; }
				
				//Populate the DirectoryInfo Object for the Local Files
				DirectoryInfo workSubDir = new DirectoryInfo(workingSubDir);

				//Set the Working Values for the Name of the Subdirectory Directory
				subDirName = workSubDir.Name;
				
				//Set the Values for the Subdirectory Directory Local Path for the File Directory
				subDirPath = workSubDir.FullName.ToString() + @"\";

				//Set the Values for the Subdirectory Directory UNC Path for the File Directory
				subDirUNCPath = GetUNCPath(workingSubDir, remoteServer) + @"\";

				//Populate the DirectoryInfo Object for the Remote Subdirectory Directories
				DirectoryInfo localSubDir = new DirectoryInfo(subDirUNCPath);

				//Populate the local datapoint results as a List of strings to publish
				//This List holds the results and then is filtered to the MaintInfoAdapter class for output
				List<string> subDelResult = new List<string>();

				//Delete subdirectories from the local directories
				subDelResult = em.DelDirs(delete, localSubDir, ageRetentionFilterUsed, ageRetentionFilterDays);

				//Populate the IEnumerable local datapoint results
				IEnumerable<MaintInfoAdapter> subDelString = GetMaintenanceResults(subDelResult);
				subDirResults = response.WithFiltering().PublishRange(subDelString);

				//Publish the data to the designer
				values.Add("Subdirectory Directory " + paddedFormatSubDirFieldCount + " Name", subDirName);
				values.Add("Subdirectory Directory " + paddedFormatSubDirFieldCount + " Path", subDirPath);
				values.Add("Subdirectory Directory " + paddedFormatSubDirFieldCount + " UNC Path", subDirUNCPath);
				values.Add("Subdirectory Directory " + paddedFormatSubDirFieldCount + " Results", subDirResults);
			}
			#endregion

			#region Execute OIS Footprint File and Directory Maintenance

			//If the Functional Mode is OIS Footprint Maintenance then process the OIS Files
			if (functionality == "OIS Footprint Maintenance")
			{
				#region Working File Directory and File Type Ext Strings/Int

				//Working File Directory Data
				string workingFileDirName = "";
				string fileDelExtName = "";
				string workingOISFileDir = "";
				string workingOISFileDelExt = "";
				string oisFPFileDirName = "";
				string oisFPFileDirPath = "";
				string oisFPFileDirUNCPath = "";
				int oisFPFileDelCount = 0;
				string fileDirKeyNameProcess = "";

				#endregion

				#region Process OIS File Directory Iteration

				//Process OIS File Maintenance
				foreach (KeyValuePair<string, string> kvp in oisFPFileDirs)
				{
					//Populate the File Directory name
					fileDirKeyNameProcess = kvp.Key.ToString();

					//Populate the File Directory name
					workingFileDirName = "File Directory " + fileDirKeyNameProcess;

					//Populate the File Directory Type Filter
					fileDelExtName = "File Directory " + fileDirKeyNameProcess + " File Type Filter";
					workingOISFileDelExt = request.Inputs[fileDelExtName].AsString();

					//Populate the File Directory
					workingOISFileDir = request.Inputs[workingFileDirName].AsString();
								
					//Populate the DirectoryInfo Object for the Local Files if working File Directory Length is > 0
					if (workingOISFileDir.Length > 0)
					{
						DirectoryInfo workFileDir = new DirectoryInfo(workingOISFileDir);

						//Set the Working Values for the Name of the File Directory
						oisFPFileDirName = workFileDir.Name;

						//Set the Values for the Local Path for the File Directory
						oisFPFileDirPath = workFileDir.FullName.ToString() + @"\";

						//Set the Values for the UNC Path for the File Directory
						oisFPFileDirUNCPath = GetUNCPath(workingOISFileDir, remoteServer) + @"\";

						//Populate the DirectoryInfo Object for the Remote Files
						DirectoryInfo localFileDir = new DirectoryInfo(oisFPFileDirUNCPath);

						//Populate the local datapoint results as a List of strings to publish
						//This List holds the results and then is filtered to the MaintInfoAdapter class for output
						List<string> fileDelResult = new List<string>();
										
						//Delete files from the local directories
						fileDelResult = em.DelFiles(delete, localFileDir, workingOISFileDelExt, ageRetentionFilterUsed, ageRetentionFilterDays);

						//Populate the IEnumerable local datapoint results
						IEnumerable<MaintInfoAdapter> fileDelString = GetMaintenanceResults(fileDelResult);
						oisFPFileDelCount = response.WithFiltering().PublishRange(fileDelString);

						//Publish the data to the designer with hardcoded Name to match the Design above
						values.Add("File Directory " + fileDirKeyNameProcess + " Name", oisFPFileDirName);
						values.Add("File Directory " + fileDirKeyNameProcess + " Path", oisFPFileDirPath);
						values.Add("File Directory " + fileDirKeyNameProcess + " UNC Path", oisFPFileDirUNCPath);
						values.Add("File Directory " + fileDirKeyNameProcess + " File Type Filter", workingOISFileDelExt);
						values.Add("File Directory " + fileDirKeyNameProcess + " Results", oisFPFileDelCount);
					}
				}
				#endregion

				#region Process OIS Subdirectory Maintenance

				//Process OIS Subdirectory Maintenance
				//Required to Process a _SINGLE_ SUBDIRECTORY
				string workingSubDirOISName = "";
				string workingOISSubDir = "";
				string workingOISSubName = "";
				string workingOISSubPath = "";
				string workingOISSubUNCPath = "";
				int oisSubDelResult = 0;

				//Populate the Subdirectory Directory name
				workingSubDirOISName = "Subdirectory Directory 01 Action Server Output";

				//Populate the Subdirectory Directory
				workingOISSubDir = request.Inputs[workingSubDirOISName].AsString();

				// Only the single fixed Action Server Output subdirectory is handled; left empty,
				// it is skipped.
				if (workingOISSubDir.Length > 0)
				{			
					//Populate the DirectoryInfo Object for the Local Files
					DirectoryInfo workSubDir = new DirectoryInfo(workingOISSubDir);

					//Set the Working Values for the Name of the Subdirectory Directory
					workingOISSubName = workSubDir.Name;

					//Set the Values for the Subdirectory Directory Local Path for the File Directory
					workingOISSubPath = workSubDir.FullName.ToString() + @"\";

					//Set the Values for the Subdirectory Directory UNC Path for the File Directory
					workingOISSubUNCPath = GetUNCPath(workingOISSubDir, remoteServer) + @"\";

					//Populate the DirectoryInfo Object for the Remote Subdirectory Directories
					DirectoryInfo localSubDir = new DirectoryInfo(workingOISSubUNCPath);

					//Populate the local datapoint results as a List of strings to publish
					//This List holds the results and then is filtered to the MaintInfoAdapter class for output
					List<string> subDelResult = new List<string>();

					//Delete subdirectories from the local directories
					subDelResult = em.DelDirs(delete, localSubDir, ageRetentionFilterUsed, ageRetentionFilterDays);

					//Populate the IEnumerable local datapoint results
					IEnumerable<MaintInfoAdapter> subDelString = GetMaintenanceResults(subDelResult);
					oisSubDelResult = response.WithFiltering().PublishRange(subDelString);

					//Publish the data to the designer
					values.Add("Subdirectory Directory 01 Action Server Output Name", workingOISSubName);
					values.Add("Subdirectory Directory 01 Action Server Output Path", workingOISSubPath);
					values.Add("Subdirectory Directory 01 Action Server Output UNC Path", workingOISSubUNCPath);
					values.Add("Subdirectory Directory 01 Action Server Output Results", oisSubDelResult);
				}
				#endregion
			}
			#endregion

			//Outputs to Surface to the Designer
			//Print the Age Retention Filter Values to the Designer
			values.Add("Age Retention Filter", ageRetentionFilterUsed);
			values.Add("Age Retention Days", ageRetentionFilterDays);
			//Print the Server Name to the Designer
			values.Add("Server Name", remoteServer);

			//Publish Everything at Once
			response.Publish(values);
		}

		//This function populates the IEnumerable MaintInfoAdapter class with the data for the Final Design and Output of the PAF
		//for each File or Subdirectory Maintained
		IEnumerable<MaintInfoAdapter> GetMaintenanceResults(List<string> maintenanceResults)
		{
			foreach (var result in maintenanceResults)
			{
				var maintenanceResult = new MaintInfoAdapter(result);
				yield return maintenanceResult;
			}
		}
		#endregion
	}
}
