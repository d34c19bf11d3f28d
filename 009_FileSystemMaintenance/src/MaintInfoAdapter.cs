/*
 * Turns one semicolon-joined result line from the file or directory deletion methods into a
 * published, filterable record of UNC path, local path, creation time and age in days.
 */
using System;
using Pellelix.QuickIntegrationKit;

namespace FileSystemMaintenance
{

	[
	PellelixData
	]

	public class MaintInfoAdapter
	{
		/// <summary>
		/// Expects the field order that DelFiles and DelDirs write: UNC path, local path, creation
		/// time, age. Time and age are parsed with the current culture, the same one that formatted
		/// them.
		/// </summary>
		public MaintInfoAdapter(string result)
		{
			String localResult = result;
			String[] splitResult;
			Char delimeter = ';';

			splitResult = localResult.Split(delimeter);
			uncPath = splitResult[0];
			path = splitResult[1];
			
			createTime = DateTime.Parse(splitResult[2]);
			// Rounded to four decimals; for example, 3.1234567 becomes 3.1235.
			age = Math.Round(Double.Parse(splitResult[3]), 4);
		}

		#region Path

		string path = "";

		[
			PellelixOutput("Results - Path", Description = "Path of the File or Subdirectory Maintained"),
			PellelixFilter
		]

		public string Path
		{
			get { return path; }
		}

		#endregion

		#region UNC Path

		string uncPath = "";

		[
			PellelixFilter,
			PellelixOutput("Results - UNC Path", Description = "UNC Path of the File or Subdirectory Maintained")
		]

		public string UNCPath
		{
			get { return uncPath; }
		}

		#endregion

		#region Create Time

		DateTime createTime;

		[
			PellelixOutput("Results - Create Time", Description = "Create Time of the File or Subdirectory Maintained"),
			PellelixFilter
		]

		public DateTime CreateTime
		{
			get { return createTime; }
		}

		#endregion

		#region Age

		double age;

		[
			PellelixOutput("Results - Age (Days)", Description = "Age in Days of the File or Subdirectory Maintained"),
			PellelixFilter
		]

		public double Age
		{
			get { return age; }
		}

		#endregion

	}
}
