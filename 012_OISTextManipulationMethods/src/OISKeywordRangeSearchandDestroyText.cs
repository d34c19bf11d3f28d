/*
 * Deletes a block of lines from a text file around the first line containing a search text:
 * "Before" deletes from the top through that line, any other value deletes that line and
 * everything after it. keywordRangeSearchandDestroyFile renames the file to ".tmp", reads it once
 * to find the 1-based number of the matching line, reads it again to copy the kept lines to the
 * original path, then deletes the copy and recounts the new file to report the lines removed.
 */
using System;
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("Keyword Range Search and Destroy Text", ShowFilters=false)]
public class OISKeywordRangeSearchandDestroyText
{


		string beforeorafter = "";
		string textfilenamepath = "";
		string temptextfilenamepath = "";
		string textFileName = "";
		string textFilePathName = "";
		string searchtext = "";
		string lineText = "";

		int lineCountOld;
		int lineCountNew;
		int numLinesDeleted;
		int numFileNameLength;

		bool foundText;
		int lineNum;


	private FileInfo krsadtFileInfo;

	[PellelixInput("Text File Name and Path")]
	public FileInfo FilePath
	{
		set {krsadtFileInfo = value;}
	}



	[PellelixInput("Search Text (case sensitive)")][PellelixOutput("Searched Text")]
	public string SearchText
		{
		get {return searchtext;}
		set {searchtext = value;}
		}

	[PellelixInput("Delete (inclusive of search text)", Options="Before,After")][PellelixOutput("Delete")]
	public string BeforeOrAfter
		{
		get {return beforeorafter;}
		set {beforeorafter = value;}
		}


	[PellelixMethod]
	public void keywordRangeSearchandDestroyFile() {

		textfilenamepath = krsadtFileInfo.FullName;
		temptextfilenamepath = textfilenamepath + ".tmp";

		krsadtFileInfo.MoveTo(temptextfilenamepath);


		StreamReader foundTextSR = new StreamReader(temptextfilenamepath);

			int lineCount = 0;
			do
			{
				lineText = foundTextSR.ReadLine();
      				if(lineText!=null)
      				{
					foundText = lineText.Contains(searchtext);
					lineCount = lineCount + 1;
				}

			} while(lineText != null && !foundText);

			if (foundText == true)
			{
				// With no match lineNum stays at its default 0, so "Before" keeps every line.
				lineNum = lineCount;
			}

		foundTextSR.Close();



		StreamReader tempFileSR = new StreamReader(temptextfilenamepath);
		StreamWriter tempFileSW = new StreamWriter(textfilenamepath);

			// Only the exact string "Before" picks this branch; any other value, including empty,
			// takes the "After" path.
			if (beforeorafter == "Before")
			{
				for ( int i = 0 ; i < lineNum ; i++ )
				{
					tempFileSR.ReadLine();
					lineCountOld = lineCountOld + 1;
				}

				while ((lineText = tempFileSR.ReadLine()) != null )
				{
					tempFileSW.WriteLine(lineText);
					lineCountOld = lineCountOld + 1;
				}
			}
					else
					{

						while ((lineText = tempFileSR.ReadLine()) != null )
						{
							lineCountOld = lineCountOld + 1;
							// Keeps only the lines ahead of the match, e.g. a match on line 3
							// keeps lines 1 and 2; with no match every line is kept.
							if (lineCountOld < lineNum || !foundText)
							{
								tempFileSW.WriteLine(lineText);
							}
						}

					}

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

			numFileNameLength = krsadtFileInfo.Name.Length;

			// The FileInfo still points at the ".tmp" path from MoveTo, so dropping the last four
			// characters gives the name of the file used.
			textFileName = krsadtFileInfo.Name.Remove((numFileNameLength-4),4);

			textFilePathName = krsadtFileInfo.DirectoryName + "\\" + textFileName;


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
