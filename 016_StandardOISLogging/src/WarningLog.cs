using System;
using System.Collections;
using System.Collections.Generic;
using Pellelix.QuickIntegrationKit;

namespace StandardOISLogging
{
	// Attribute: Defines ISI as an Pellelix Object
	[PellelixObject("Warning", Description = "Warning Update to Standard OIS Log")]
	public class WarningLog : IPellelixObject
	{
		// Local Variables:
		#region Local Variables
		private bool sqlTrustedConnection = true;
		private string sqlServer = "";
		private string sqlDB = "";
		private string sqlUserID = "";
		private string sqlPassword = "";
		private bool fileSystemOutputEnabled = true;
		private WriteToFile wf = new WriteToFile();
		private string standardOISLogDirectory = "";
		#endregion       

		// Object Exposure Class:
		#region Configuration Exposure Class
		private StandardOISLoggingSettings settings;
		
		/// <summary>
		/// A collection of configuration values that are common across all objects in this pack.
		/// These values are shared by all objects and need only be specified once.
		/// </summary>
		[PellelixOutput, PellelixConfiguration()]
		public StandardOISLoggingSettings Settings
		{
			get { return settings; }
			set { settings = value; }
		}
		#endregion
		
		// Initialize the Standard Settings:
		#region Initialize the Standard Settings
		public void SetSettings()
		{
			// Standard Settings:
			sqlServer = settings.SQLServerName;
			sqlDB = settings.SQLServerDatabase;
			sqlTrustedConnection = settings.SQLTrustedConnection;
			sqlUserID = settings.SQLUserID;
			sqlPassword = settings.SQLPassword;
			fileSystemOutputEnabled = settings.FileSystemOutputEnabled;
		}
		#endregion

		// Method: Defines the Policy Designer UI
		#region Design
		public void Design(IPellelixDesigner designer)
		{
			try
			{
				// Standard Settings:
				SetSettings();
				
				// Input (Configuration Exposure over Input/Output Objects):
				// System Settings
				if(fileSystemOutputEnabled)
				{
					string standardOISPSLogFileDirectory = wf.ProgramFilesx86() + @"\Pellelix Software\Pellelix Integration Server\Action Server\Logs";
					
					designer.AddInput("Standard OIS Logging Output File Path").WithFolderBrowser().WithDefaultValue(standardOISPSLogFileDirectory);
					designer.AddOutput("Standard OIS Logging Output File Path").AsString().WithDescription("File Path of the Standard OIS Logging Output File");
				}
				
				// Physical Settings
				designer.AddInput("OISLoggingID");
				// The boolean input defaults to false, so a warning does not flag a restart unless
				// one is set explicitly.
				designer.AddInput("Policy Requires Restart").WithBooleanBrowser().WithDefaultValue(false);
				designer.AddInput("Policy Name").NotRequired();
				designer.AddInput("Stage").NotRequired();
				designer.AddInput("Job ID").NotRequired();
				designer.AddInput("Custom Field 01").NotRequired();
				designer.AddInput("Custom Field 02").NotRequired();
				designer.AddInput("Custom Field 03").NotRequired();
				designer.AddInput("Custom Field 04").NotRequired();
				
				// Input over Output:
				designer.AddOutput("Input - OISLoggingID").AsNumber().WithDescription("OISLoggingID to be used as the Unique Reference to OISLoggingID in the STANDARD_OIS_LOGGING Table");
				// Declared as a string but published as a bool in Execute; the value comes out as
				// True or False.
				designer.AddOutput("Input - Policy Requires Restart").AsString().WithDescription("True/False if the Policy being Logged Requires Restart");
				designer.AddOutput("Input - Policy Name").AsString().WithDescription("Policy Name within the Entire Workflow being Logged");
				designer.AddOutput("Input - Stage").AsString().WithDescription("Stage of the Policy within the Entire Workflow being Logged");
				designer.AddOutput("Input - Job ID").AsString().WithDescription("Unique Concatenation ID made up of Policy Components of the Entire Workflow being Logged");
				designer.AddOutput("Input - Custom Field 01").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
				designer.AddOutput("Input - Custom Field 02").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
				designer.AddOutput("Input - Custom Field 03").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");
				designer.AddOutput("Input - Custom Field 04").AsString().WithDescription("Custom Field used to capture Policy Data of the Entire Workflow being Logged");

				// Output:
                designer.AddCorellatedData(typeof(OISLogInfoAdapter));
			}
			catch (Exception)
			{
				throw;
			}
		}
		#endregion

        // Private Methods:
		#region Return SQL Results as Unique Objects
		IEnumerable<OISLogInfoAdapter> GetOISLogData(List<string> oisLogData)
		{
			foreach (string data in oisLogData)
			{
				// The directory is appended as a fourteenth field for the adapter's
				// Log_File_Directory; standardOISLogDirectory is set in Execute before the
				// iterator is enumerated.
				yield return new OISLogInfoAdapter(data + ";" + standardOISLogDirectory + @"\");
			}
		}
		#endregion

		// Execute: Defines the Policy Object Runtime
		#region Execute
		public void Execute(IPellelixRequest request, IPellelixResponse response)
		{
			try
			{
				// Standard Settings:
				SetSettings();
				
				// Published Output Items:
				// Using Dictionary: http://blog.pellelix.com/post/Publishing-multiple-values-from-QuickIntegrationKit-objects-(IPellelixResponse-Publish).aspx
				Dictionary<string, object> outputItems = new Dictionary<string, object>();

				// Local Objects:
				// SQL Execution Objects:
				ExecuteSQL es = new ExecuteSQL();
				List<string> completedLogData = new List<string>();
				
				// SQL Parameters To Be Used:
				List<string> sqlParameters = new List<string>();
				
				// Internal Variables:
				string policyRestartBool = "";

				// Data From Inputs:
				// SQL Parameters From Input (IPellelixRequest):
				// OIS SQL Parameters:
				string ois_OISLoggingID = request.Inputs["OISLoggingID"].AsString();
				string ois_Policy_Name = request.Inputs["Policy Name"].AsString();
				string ois_Stage = request.Inputs["Stage"].AsString();
				string ois_JobID = request.Inputs["Job ID"].AsString();
				string ois_Custom_Field_01 = request.Inputs["Custom Field 01"].AsString();
				string ois_Custom_Field_02 = request.Inputs["Custom Field 02"].AsString();
				string ois_Custom_Field_03 = request.Inputs["Custom Field 03"].AsString();
				string ois_Custom_Field_04 = request.Inputs["Custom Field 04"].AsString();
				bool isPolicyRestart = request.Inputs["Policy Requires Restart"].AsBoolean();

				// Directory where Standard OIS Log will be Created:
				if (fileSystemOutputEnabled) standardOISLogDirectory = request.Inputs["Standard OIS Logging Output File Path"].AsString();
				
				// ADD SQL Parameters:
				sqlParameters.Add(ois_OISLoggingID);
				// Positional parameter list for the stored procedure; it must stay in the same
				// order as the End object's, which sends "4 - Completed" in the status slot.
				sqlParameters.Add("2 - Warning");
				sqlParameters.Add(ois_Stage);
				sqlParameters.Add(ois_Policy_Name);
				sqlParameters.Add(ois_JobID);
				sqlParameters.Add(ois_Custom_Field_01);
				sqlParameters.Add(ois_Custom_Field_02);
				sqlParameters.Add(ois_Custom_Field_03);
				sqlParameters.Add(ois_Custom_Field_04);
				
				// If a Policy Requires Restart, mark it:
				if(isPolicyRestart)
				{
					policyRestartBool = "1";
				}
				else
				{
					policyRestartBool = "0";
				}

				// The restart flag goes in as "1"/"0" because every parameter is passed as a
				// string, and it fills the slot that the End object sets to "0"; the last
				// parameter is "0" here and "1" for End.
				sqlParameters.Add(policyRestartBool);
				sqlParameters.Add("0");

				// Execute SQL Stored Procedure:
				completedLogData = es.GetSQLResults(2, sqlParameters, sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);
				
				// Create Objects for Output:
				// We have to break down the list of SQL results to objects.
				IEnumerable oisLogData = GetOISLogData(completedLogData);
                // Enumerating the iterator parses every row; a malformed row throws before any
                // file is written.
                response.WithFiltering().PublishRange(oisLogData);
				

				if(fileSystemOutputEnabled)
				{
					foreach(string completeData in completedLogData)
					{
						string[] oisLogValues = completeData.Split(';');
						
						// Uses the start time (third field) and the ID (first field), the same
						// rule the adapter uses for Log_File_Name. "HH" is a 24-hour clock.
						string completeLogFileName = "PSLogs." + (DateTime.Parse(oisLogValues[2])).ToString("yyyyMMddHHmmss") + "." + oisLogValues[0] + ".log";
						string completeLogFilePath = standardOISLogDirectory + @"\" + completeLogFileName;
						
						// Specify File to Write To:
						System.IO.FileInfo outputFile = new System.IO.FileInfo(completeLogFilePath); 

						// Write Log Data to File:
						wf.writeToFile(outputFile, completeData);

						// Publish Standard OIS Log File Path (the last row's):
						outputItems["Standard OIS Logging Output File Path"] = completeLogFilePath;
					}
				}
				
				// Standard Published Output:
				outputItems.Add("Input - OISLoggingID", ois_OISLoggingID);
				outputItems.Add("Input - Policy Requires Restart", isPolicyRestart);
				outputItems.Add("Input - Policy Name", ois_Policy_Name);
				outputItems.Add("Input - Stage", ois_Stage);
				outputItems.Add("Input - Job ID", ois_JobID);
				outputItems.Add("Input - Custom Field 01", ois_Custom_Field_01);
				outputItems.Add("Input - Custom Field 02", ois_Custom_Field_02);
				outputItems.Add("Input - Custom Field 03", ois_Custom_Field_03);
				outputItems.Add("Input - Custom Field 04", ois_Custom_Field_04);

				// Publish Standard OIS Log Output:
				response.Publish(outputItems);
			}
			catch (Exception)
			{
				throw;
			}
		}
		#endregion
	}
}
