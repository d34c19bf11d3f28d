/*
 * Turns one semicolon-separated result row into typed, read-only fields that the End and Warning
 * objects publish as filterable correlated data. Fields 0 to 12 come from a row those objects get
 * back from ExecuteSQL, and field 13 is the log directory that their GetOISLogData appends before
 * calling the constructor. The log file name is built from the row's start time and ID, so it
 * matches the file those objects write.
 */
using System;
using Pellelix.QuickIntegrationKit;

namespace StandardOISLogging
{
	[PellelixData]
	public class OISLogInfoAdapter
	{
		#region Internal Variables
		private int oisLoggingID;
        private bool requiresRestart;
        private DateTime startDateTime;
        private DateTime lastUpdateDateTime;
        private DateTime endDateTime;
        private string status = "";
        private string stage = "";
		private string policyName = "";
		private string jobID = "";
		private string customField_01 = "";
		private string customField_02 = "";
		private string customField_03 = "";
		private string customField_04 = "";
		private string logFileName = "";
		private string logFileDirectory = "";
		#endregion

		/// <summary>
		/// Expects at least fourteen fields in this order: ID, restart flag, start, last update,
		/// end, status, stage, policy name, job ID, four custom fields, then directory. Fewer
		/// fields throw IndexOutOfRangeException, and a non-numeric ID or flag or an unparsable
		/// date throws FormatException, so no adapter is built for that row.
		/// </summary>
		public OISLogInfoAdapter(string result)
		{
			// Break results to individual fields:
			string[] resArray = result.Split(';');

			// Standard Published Output:
			// Fields from the STANDARD_OIS_LOGGING Table
			oisLoggingID = Convert.ToInt32(resArray[0]);
			
			// Only the number 1 sets the flag, so "0" or any other number such as "2" gives false.
			// A value outside the Int16 range throws OverflowException.
			if(Convert.ToInt16(resArray[1]) == 1)
			{
				requiresRestart = true;
			}
			else
			{
				requiresRestart = false;
			}
			
			// Date based fields:
			startDateTime = DateTime.Parse(resArray[2]);
			lastUpdateDateTime = DateTime.Parse(resArray[3]);
			
			// An empty fifth field means no end time has been stored yet; it maps to
			// DateTime.MinValue instead of failing in DateTime.Parse.
			if(resArray[4].Length == 0)
			{
				endDateTime = DateTime.MinValue;
			}
			else
			{
				endDateTime = DateTime.Parse(resArray[4]);
			}
			
			status = resArray[5];
			stage = resArray[6];
			policyName = resArray[7];
			jobID = resArray[8];
			customField_01 = resArray[9];
			customField_02 = resArray[10];
			customField_03 = resArray[11];
			customField_04 = resArray[12];
			// Must stay the same as the file name built in the Warning and End objects, so the
			// name published here matches the file that was written; "HH" gives a 24-hour clock.
			logFileName = "PSLogs." + (DateTime.Parse(resArray[2])).ToString("yyyyMMddHHmmss") + "." + resArray[0] + ".log";
			// GetOISLogData appends a trailing backslash to the directory, so Log_File_Directory
			// followed by Log_File_Name gives the same path the End and Warning objects write to.
			logFileDirectory = resArray[13];
		}

		#region Output Accessors
		/// <summary>
		/// Every accessor carries both PellelixFilter and PellelixOutput, so the rows published
		/// through WithFiltering().PublishRange appear under these output names and can be filtered
		/// on them.
		/// </summary>
		[PellelixFilter, PellelixOutput("Results - OISLoggingID", Description="OISLoggingID field from the STANDARD_OIS_LOGGING Table")]
        public int OISLoggingID
		{
			get { return oisLoggingID; }
		}
		
		[PellelixFilter, PellelixOutput("Results - Requires_Restart", Description="Requires_Restart field from the STANDARD_OIS_LOGGING Table")]
		public bool Requires_Restart
		{
			get { return requiresRestart; }
		}
		
		[PellelixFilter, PellelixOutput("Results - Start_DateTime", Description="Start_DateTime field from the STANDARD_OIS_LOGGING Table")]
		public DateTime Start_DateTime
		{
			get { return startDateTime; }
		}
		
		[PellelixFilter, PellelixOutput("Results - LastUpdate_DateTime", Description="LastUpdate_DateTime field from the STANDARD_OIS_LOGGING Table")]
		public DateTime LastUpdate_DateTime
		{
			get { return lastUpdateDateTime; }
		}
		
		[PellelixFilter, PellelixOutput("Results - End_DateTime", Description="End_DateTime field from the STANDARD_OIS_LOGGING Table")]
		public DateTime End_DateTime
		{
			// Returns DateTime.MinValue for rows whose end field was empty, which lets a policy
			// tell an unfinished run from a finished one.
			get { return endDateTime; }
		}
		
		[PellelixFilter, PellelixOutput("Results - Status", Description="Status field from the STANDARD_OIS_LOGGING Table")]
		public string Status
		{
			get { return status; }
		}
		
		[PellelixFilter, PellelixOutput("Results - Stage", Description="Stage field from the STANDARD_OIS_LOGGING Table")]
		public string Stage
		{
			get { return stage; }
		}
		
		[PellelixFilter, PellelixOutput("Results - Policy_Name", Description="Policy_Name field from the STANDARD_OIS_LOGGING Table")]
		public string Policy_Name
		{
			get { return policyName; }
		}
		
		[PellelixFilter, PellelixOutput("Results - JobID", Description="JobID field from the STANDARD_OIS_LOGGING Table")]
		public string JobID
		{
			get { return jobID; }
		}
		
		[PellelixFilter, PellelixOutput("Results - Custom_Field_01", Description="Custom_Field_01 field from the STANDARD_OIS_LOGGING Table")]
		public string Custom_Field_01
		{
			get { return customField_01; }
		}

		[PellelixFilter, PellelixOutput("Results - Custom_Field_02", Description="Custom_Field_02 field from the STANDARD_OIS_LOGGING Table")]
		public string Custom_Field_02
		{
			get { return customField_02; }
		}

		[PellelixFilter, PellelixOutput("Results - Custom_Field_03", Description="Custom_Field_03 field from the STANDARD_OIS_LOGGING Table")]
		public string Custom_Field_03
		{
			get { return customField_03; }
		}
		
		[PellelixFilter, PellelixOutput("Results - Custom_Field_04", Description="Custom_Field_04 field from the STANDARD_OIS_LOGGING Table")]
		public string Custom_Field_04
		{
			get { return customField_04; }
		}

		[PellelixFilter, PellelixOutput("Results - Log_File_Name", Description="Log_File_Name for Logs Generated from the STANDARD_OIS_LOGGING Table")]
		public string Log_File_Name
		{
			get { return logFileName; }
		}
		
		/// <summary>
		/// The value keeps the trailing backslash added by the caller, so it can be joined directly
		/// with Log_File_Name.
		/// </summary>
		[PellelixFilter, PellelixOutput("Results - Log_File_Directory", Description="Log_File_Path for Logs Generated from the STANDARD_OIS_LOGGING Table")]
		public string Log_File_Directory
		{
			get { return logFileDirectory; }
		}
		#endregion
	}	
}
