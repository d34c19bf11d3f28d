/*
 * Replaces text inside a file line by line, either literally or by regular expression, and puts
 * the original file back if the replace fails. replaceText renames the file to a ".tmp" sibling,
 * writes each changed line to the original path, and on success deletes the copy; on an exception
 * inside the try it restores the copy and rethrows. FilePath, FindText, ReplaceText and IsRegex
 * must be set before the call.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("In File Replace Text", ShowFilters=false)]
public class OISInFileReplaceText
{
		string textfilenamepath = "";
		string temptextfilenamepath = "";
		string textFileName = "";
		string textFilePathName = "";
		string lineText = "";

		string findtext = "";
		string replacetext = "";

		bool isregex;

		int numFileNameLength;

	private FileInfo inFileInfo;

	[PellelixInput("RegEx Replace")][PellelixOutput("RegEx Replace")]
	public bool IsRegex
		{
			get {return isregex;}
			set {isregex = value;}
		}

	[PellelixInput("Text File Name and Path")]
	public FileInfo FilePath
	{
		set {inFileInfo = value;}
	}

	[PellelixInput("Find Text")][PellelixOutput("Find Text")]
	public string FindText
		{
		get {return findtext;}
		set {findtext = value;}
		}

	[PellelixInput("Replace Text")][PellelixOutput("Replace Text")]
	public string ReplaceText
		{
		get {return replacetext;}
		set {replacetext = value;}
		}



	[PellelixMethod]
	public void replaceText() {

		textfilenamepath = inFileInfo.FullName;
		temptextfilenamepath = textfilenamepath + ".tmp";

		inFileInfo.MoveTo(temptextfilenamepath);

		StreamReader tempFileSR = new StreamReader(temptextfilenamepath);
		StreamWriter tempFileSW = new StreamWriter(textfilenamepath);

		try
		{
		if (isregex)
		{
			// Each line is matched on its own without its line break, so a pattern that spans
			// lines, such as one holding \n, never matches.
			while ((lineText = tempFileSR.ReadLine()) != null )
			{
			string findtextRegEx = findtext;
			string replacetextRegEx = Regex.Unescape(replacetext);

				lineText = Regex.Replace(lineText, findtextRegEx, replacetextRegEx, RegexOptions.Multiline);
				tempFileSW.WriteLine(lineText);
			}
		}
		else
		{
		// String.Replace throws ArgumentException on an empty FindText, which sends the run into
		// the restore path below.
		while ((lineText = tempFileSR.ReadLine()) != null )
		{
			lineText = lineText.Replace(findtext, replacetext);
			tempFileSW.WriteLine(lineText);
		}

		}
		}
		catch
		{
			// A failed replace, such as an invalid pattern, puts the original file back.
			tempFileSR.Close();
			tempFileSW.Close();
			// Deletes the partly written output so the ".tmp" copy can be moved back under the
			// original name.
			File.Delete(textfilenamepath);
			File.Move(temptextfilenamepath, textfilenamepath);
			throw;
		}

		// WriteLine ends every line with the environment's newline, so the rewritten file always
		// ends with a line break.
		tempFileSR.Close();
		tempFileSW.Close();

		File.Delete(temptextfilenamepath);


			numFileNameLength = inFileInfo.Name.Length;

			// Drops the ".tmp" that MoveTo added, e.g. "conf.ini.tmp" gives "conf.ini", the file used.
			textFileName = inFileInfo.Name.Remove((numFileNameLength-4),4);

			textFilePathName = inFileInfo.DirectoryName + "\\" + textFileName;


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
