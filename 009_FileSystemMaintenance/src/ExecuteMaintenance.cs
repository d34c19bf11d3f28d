using System;
using System.IO;
using System.Collections.Generic;

namespace FileSystemMaintenance
{
	#region Execute Maintenance Class

	/// <summary>
	/// uncPath, nonUNCPath and currentTime are instance state shared by every call; age is measured
	/// from the moment this object was created, not from each call.
	/// </summary>
	public class ExecuteMaintenance
	{
		string uncPath = "";
		string nonUNCPath = "";
		DateTime currentTime = DateTime.Now;

		#region DelFiles

		//This method deletes the files in the subdirs based on the file type filters (by file extensions), age retention filter, and days.
		//Returns a Variable Count List of each File that is reported or deleted; if no filter is specified, then no deletions occur - thus an empty list is returned
		public List<string> DelFiles(bool delete, DirectoryInfo fileDir, string fileExt, string ageRetentionFilter, int retentionDaysFilter)
		{
			try
			{
				//Variables for deleting files
				DateTime creationTime;
				// Cutoff point: with 30 days, items created more than 30 days before now count as
				// "is more than".
				DateTime retentionCutoff = DateTime.Now.AddDays(-retentionDaysFilter);

				//Declare the Report Lists
				List<string> delFiles = new List<string>();

				//Inititality if the Source is Valid; if not, do nothing
				if (fileDir.Exists)
				{

					//Process each File and Directory in the File Directory based on the extension file filter and age retention filter
					foreach (FileInfo file in fileDir.GetFiles(fileExt))
					{
						uncPath = file.FullName;
						// Expects the path to contain "$\", as produced by GetUNCPath; the full
						// name is reported as both the UNC and local path.
						nonUNCPath = GetNonUNCPath(uncPath);
						creationTime = file.CreationTime;
						TimeSpan age = currentTime - creationTime;
						switch (ageRetentionFilter)
						{
							case "(no age filter)":
								// Entries are joined with ';'. MaintInfoAdapter splits on that
								// character, so a ';' inside a path shifts the fields it reads.
								delFiles.Add(uncPath + ";" + nonUNCPath + ";" + creationTime + ";" + age.TotalDays.ToString());
								if (delete) { file.Delete(); }
								break;
							case "is less than":
								// The upper bound leaves out items with creation times after this
								// object was created.
								if ((creationTime > retentionCutoff) && (creationTime < currentTime))
								{
									delFiles.Add(uncPath + ";" + nonUNCPath + ";" + creationTime + ";" + age.TotalDays.ToString());
									if (delete) { file.Delete(); }
								}
								break;
							case "is more than":
								if (creationTime < retentionCutoff)
								{
									delFiles.Add(uncPath + ";" + nonUNCPath + ";" + creationTime + ";" + age.TotalDays.ToString());
									if (delete) { file.Delete(); }
								}
								break;
						}
					}
				}
				// An age filter value that matches no case adds nothing, so the returned list is
				// empty.
				return delFiles;
			}
			catch
			{
				throw;
			}
		}
		#endregion DelFiles

		#region DelDirs - Version for passing in with the user

		//This method deletes the directories in the subdirs based on the age retention filter and days
		//Returns a Variable Count List of each Directory that is reported or deleted; if no filter is specified, then no deletions occur - thus an empty list is returned
		public List<string> DelDirs(bool delete, DirectoryInfo dirDir, string ageRetentionFilter, int retentionDaysFilter)
		{
			try
			{
				//Variables for deleting directories
				DateTime creationTime;
				DateTime retentionCutoff = DateTime.Now.AddDays(-retentionDaysFilter);

				//Declare the Report Lists
				List<string> delDirs = new List<string>();

				//Inititality if the Source is Valid; if not, do nothing
				if (dirDir.Exists)
				{
					//Process each Directory in the Directory based on the age retention filter
					foreach (DirectoryInfo dir in dirDir.GetDirectories())
					{
						uncPath = dir.FullName;
						nonUNCPath = GetNonUNCPath(uncPath);
						creationTime = dir.CreationTime;
						TimeSpan age = currentTime - creationTime;
						switch (ageRetentionFilter)
						{
							case "(no age filter)":
								delDirs.Add(uncPath + ";" + nonUNCPath + ";" + creationTime + ";" + age.TotalDays.ToString());
								// Recursive delete removes each matched subfolder with everything
								// inside it.
								if (delete) { dir.Delete(true); }
								break;
							case "is less than":
								if ((creationTime > retentionCutoff) && (creationTime < currentTime))
								{
									delDirs.Add(uncPath + ";" + nonUNCPath + ";" + creationTime + ";" + age.TotalDays.ToString());
									if (delete) { dir.Delete(true); }
								}
								break;
							case "is more than":
								if (creationTime < retentionCutoff)
								{
									delDirs.Add(uncPath + ";" + nonUNCPath + ";" + creationTime + ";" + age.TotalDays.ToString());
									if (delete) { dir.Delete(true); }
								}
								break;
						}
					}
				}
				return delDirs;
			}
			catch
			{
				throw;
			}
		}

		#endregion DelDirs - Version for passing in with the user

		#region GetNonUNCPath

		/// <summary>
		/// Reverses GetUNCPath: "\\srv\c$\Logs\a.log" becomes "c:\Logs\a.log". With no "$\",
		/// IndexOf gives -1 and Substring throws.
		/// </summary>
		public string GetNonUNCPath(string path)
		{
			string localPath = "";
			int localPathIndex = 0;
			string localPathPartOne = "";
			string localPathPartTwo = "";

			//Mono gives the path with '/' separators; read it with '\' as Windows gives it
			path = path.Replace(Path.DirectorySeparatorChar, '\\');
			localPathIndex = path.IndexOf(@"$\");
			localPathPartOne = path.Substring(localPathIndex - 1, 1) + ":";
			localPathPartTwo = path.Substring(localPathIndex + 1, (path.Length - localPathIndex - 1));
			localPath = localPathPartOne + localPathPartTwo;
			return localPath;
		}

		#endregion GetNonUNCPath

		#region ProgramFilesx86

		//Function to return the Program Files folder location - installations that are x86 vs x64
		public string ProgramFilesx86()
		{
			// A 64-bit process, or a 32-bit process on a 64-bit OS (PROCESSOR_ARCHITEW6432 set),
			// uses "ProgramFiles(x86)".
			if (((8 == IntPtr.Size) || (!String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")))))
			{
				return Environment.GetEnvironmentVariable("ProgramFiles(x86)");
			}

			return Environment.GetEnvironmentVariable("ProgramFiles");
		}
		#endregion ProgramFilesx86

	}
	#endregion Execute Maintenance Class
}
