/*
 * Deletes from a text file every line that contains any of up to five search texts, and reports
 * how many lines went. keywordSearchandDestroy gathers the non-empty search texts, renames the
 * file to ".tmp", writes back only the lines holding none of them, deletes the copy, and recounts
 * the rewritten file to get the deleted total. The search text properties and FilePath must be set
 * before the call.
 */
using System;
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("Keyword Search and Destroy Text", ShowFilters=false)]
public class OISKeywordSearchandDestroyText
{


		string textfilenamepath = "";
		string temptextfilenamepath = "";
		string textFileName = "";
		string textFilePathName = "";

		/// <summary>
		/// Number of non-empty search texts, which picks how many keys each line is tested against.
		/// </summary>
		int searchTextCounter;

		string searchtext1 = "";
		string searchtext2 = "";
		string searchtext3 = "";
		string searchtext4 = "";
		string searchtext5 = "";
		string lineText = "";

		int lineCountOld;
		int lineCountNew;
		int numLinesDeleted;
		int numFileNameLength;


	private FileInfo ksadFileInfo;

	[PellelixInput("Text File Name and Path")]
	public FileInfo FilePath
	{
		set {ksadFileInfo = value;}
	}


	[PellelixInput("Search Text 1 (case sensitive)")][PellelixOutput("Searched Text 1")]
	public string SearchText1
		{
		get {return searchtext1;}
		set {searchtext1 = value;}
		}

	[PellelixInput("Search Text 2 (case sensitive)")][PellelixOutput("Searched Text 2")]
	public string SearchText2
		{
		get {return searchtext2;}
		set {searchtext2 = value;}
		}

	[PellelixInput("Search Text 3 (case sensitive)")][PellelixOutput("Searched Text 3")]
	public string SearchText3
		{
		get {return searchtext3;}
		set {searchtext3 = value;}
		}

	[PellelixInput("Search Text 4 (case sensitive)")][PellelixOutput("Searched Text 4")]
	public string SearchText4
		{
		get {return searchtext4;}
		set {searchtext4 = value;}
		}

	[PellelixInput("Search Text 5 (case sensitive)")][PellelixOutput("Searched Text 5")]
	public string SearchText5
		{
		get {return searchtext5;}
		set {searchtext5 = value;}
		}

	[PellelixMethod]
	public void keywordSearchandDestroy() {

			// The count covers non-empty search texts, and the switch tests the filled texts in
			// order, so a gap between filled texts is skipped.
			string[] keys = Array.FindAll(new string[] { searchtext1, searchtext2, searchtext3, searchtext4, searchtext5 }, t => t.Length > 0);
			searchTextCounter = keys.Length;

		textfilenamepath = ksadFileInfo.FullName;
		temptextfilenamepath = textfilenamepath + ".tmp";

		ksadFileInfo.MoveTo(temptextfilenamepath);

		StreamReader tempFileSR = new StreamReader(temptextfilenamepath);
		StreamWriter tempFileSW = new StreamWriter(textfilenamepath);


			while ((lineText = tempFileSR.ReadLine()) != null )
			{

				// With no filled search text no case matches, so no line is written and the file
				// is left empty, every line counting as deleted.
				switch (searchTextCounter)
				{
				case 1:
					if (lineText.IndexOf(keys[0]) < 0)
					{
					tempFileSW.WriteLine(lineText);
					}
				break;
				case 2:
					// A line is kept only when every key is absent, e.g. keys "ERR" and "WARN"
					// keep "ok" but drop "WARN: disk"; the non-short-circuit & tests every key but
					// gives the same result as &&.
					if ((lineText.IndexOf(keys[0]) < 0) & (lineText.IndexOf(keys[1]) < 0))
					{
					tempFileSW.WriteLine(lineText);
					}
				break;
				case 3:
					if ((lineText.IndexOf(keys[0]) < 0) & (lineText.IndexOf(keys[1]) < 0) & (lineText.IndexOf(keys[2]) < 0))
					{
					tempFileSW.WriteLine(lineText);
					}
				break;
				case 4:
					if ((lineText.IndexOf(keys[0]) < 0) & (lineText.IndexOf(keys[1]) < 0) & (lineText.IndexOf(keys[2]) < 0) & (lineText.IndexOf(keys[3]) < 0))
					{
					tempFileSW.WriteLine(lineText);
					}
				break;
				case 5:
					if ((lineText.IndexOf(keys[0]) < 0) & (lineText.IndexOf(keys[1]) < 0) & (lineText.IndexOf(keys[2]) < 0) & (lineText.IndexOf(keys[3]) < 0) & (lineText.IndexOf(keys[4]) < 0))
					{
					tempFileSW.WriteLine(lineText);
					}
				break;
				}

				// Counts every line read, kept or dropped, so the old count minus the recount of
				// the new file is the number removed.
				lineCountOld = lineCountOld + 1;
			}

			// Closing the writer flushes it, so the recount below sees every kept line.
			tempFileSR.Close();
			tempFileSW.Close();

			File.Delete(temptextfilenamepath);

		StreamReader newFileSR = new StreamReader(textfilenamepath);
			while ((lineText = newFileSR.ReadLine()) != null )
			{
				lineCountNew = lineCountNew + 1;
			}

			newFileSR.Close();

			numLinesDeleted = lineCountOld - lineCountNew;

			numFileNameLength = ksadFileInfo.Name.Length;

			// Drops the ".tmp" that MoveTo added, e.g. "data.txt.tmp" gives "data.txt", the file used.
			textFileName = ksadFileInfo.Name.Remove((numFileNameLength-4),4);

			// The FileInfo still names the ".tmp" path, so the directory joined with the trimmed
			// name gives the full path of the file that was rewritten.
			textFilePathName = ksadFileInfo.DirectoryName + "\\" + textFileName;


	}


	[PellelixOutput("Number of Lines Deleted", Description="Number of Lines Deleted based on Searched Text")]
		public int LinesDeleted
		{
			get { return this.numLinesDeleted; }
		}

	[PellelixOutput("Text File Name", Description="Name of the Text File Used")]
		public string TextFile
		{
			get { return this.textFileName; }
		}

	[PellelixOutput("Text File Name and Path", Description="Name of the Text File and Path Used")]
		public string TextFileNamePath
		{
			get { return this.textFilePathName; }
		}

}

}
