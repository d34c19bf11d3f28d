/*
 * Removes every empty line from a text file in place and reports how many it removed.
 * blankLineSearchandDestroy renames the file to a ".tmp" sibling, copies each non-empty line back
 * to the original path, deletes the copy, then rereads the new file to count its lines. FilePath
 * must be set before the method runs.
 */
using System.IO;
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("Blank Line Search and Destroy Text", ShowFilters=false)]
public class OISBlankLineSearchandDestroyText
{


		string textfilenamepath = "";
		string temptextfilenamepath = "";
		string textFileName = "";
		string textFilePathName = "";
		string lineText = "";

		int lineCountOld;
		int lineCountNew;
		int numLinesDeleted;
		int numFileNameLength;


	private FileInfo blsadFileInfo;

	[PellelixInput("Text File Name and Path")]
	public FileInfo FilePath
	{
		set {blsadFileInfo = value;}
	}


	[PellelixMethod]
	public void blankLineSearchandDestroy() {

		textfilenamepath = blsadFileInfo.FullName;
		temptextfilenamepath = textfilenamepath + ".tmp";

		// After MoveTo the FileInfo points at the ".tmp" path, which frees the original name for
		// the writer below.
		blsadFileInfo.MoveTo(temptextfilenamepath);

		StreamReader tempFileSR = new StreamReader(temptextfilenamepath);
		StreamWriter tempFileSW = new StreamWriter(textfilenamepath);

			while ((lineText = tempFileSR.ReadLine()) != null )
			{
				// Only a line of length zero is dropped; a line holding spaces or tabs is kept.
				if (lineText != "")
				{
					tempFileSW.WriteLine(lineText);
				}

				lineCountOld = lineCountOld + 1;
			}

			tempFileSR.Close();
			tempFileSW.Close();

			File.Delete(temptextfilenamepath);

		// Counting the rewritten file gives the kept lines, e.g. 5 lines read with 2 empty gives 5
		// minus 3, so 2 deleted.
		StreamReader newFileSR = new StreamReader(textfilenamepath);
			while ((lineText = newFileSR.ReadLine()) != null )
			{
				lineCountNew = lineCountNew + 1;
			}

			newFileSR.Close();

			numLinesDeleted = lineCountOld - lineCountNew;

			numFileNameLength = blsadFileInfo.Name.Length;

			// Drops the ".tmp" that MoveTo added, e.g. "log.txt.tmp" gives "log.txt", the file used.
			textFileName = blsadFileInfo.Name.Remove((numFileNameLength-4),4);

			textFilePathName = blsadFileInfo.DirectoryName + "\\" + textFileName;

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
