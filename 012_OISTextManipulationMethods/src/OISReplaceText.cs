/*
 * Replaces text within a string, by regular expression when IsRegex is set and literally
 * otherwise, leaving the result in OutputText after replaceText runs.
 */
using System;
using System.Text.RegularExpressions;
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("Replace Text", ShowFilters=false)]
public class OISReplaceText
{

	string inputtext = "";
	string findtext = "";
	string replacetext = "";
	string actionText = "";
	bool isregex;

	[PellelixInput("RegEx Replace")][PellelixOutput("RegEx Replace")]
	public bool IsRegex
		{
			get {return isregex;}
			set {isregex = value;}
		}

	[PellelixInput("Input Text")][PellelixOutput("Input Text")]
	public string InputText
		{
		get {return inputtext;}
		set {inputtext = value;}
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

		if (isregex)
		{
		// The pattern goes to the regex as typed, which reads \n, \t and \d itself; Unescape turns
		// \n or \t typed into the replacement into the real characters.
		string findtextRegEx = findtext;
		string replacetextRegEx = Regex.Unescape(replacetext);

			// Multiline lets ^ and $ match at each line's start and end inside inputtext, and the
			// replacement still reads $1 or $0 as group substitutions.
			actionText = Regex.Replace(inputtext, findtextRegEx, replacetextRegEx, RegexOptions.Multiline);
		}
		else
		{
			// The literal replace is case-sensitive and replaces every occurrence; an empty
			// FindText makes String.Replace throw ArgumentException.
			actionText = inputtext.Replace(findtext, replacetext);
		}
	}


	[PellelixOutput("Result Text", Description="Resulting Text")]
		public string OutputText
		{
			get { return this.actionText; }
		}

}

}
