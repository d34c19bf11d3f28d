/*
 * Splits a text at the Nth occurrence, 1 to 10, of a search string, joining the text before and
 * after it with ";" and reporting the 1-based position of that occurrence. findCharacterOccurrence
 * first builds ten "text after the kth occurrence" strings and their indexes in the original text,
 * then a switch picks the pair that Depth asks for. TextToParse, Character and Depth must be set
 * before the method runs, and Results and CharacterPosition read what it left.
 */
using System;
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("Find Character Occurrence Text", ShowFilters=false)]
public class OISFindCharacterOccurrenceText
{

	string texttoparse = "";
	string character = "";
	string resultsText = "";

		/// <summary>
		/// resultsfor k holds the text after the kth occurrence, starting one character after the
		/// start of each match.
		/// </summary>
		string resultsfor1 = "";
		string resultsfor2 = "";
		string resultsfor3 = "";
		string resultsfor4 = "";
		string resultsfor5 = "";
		string resultsfor6 = "";
		string resultsfor7 = "";
		string resultsfor8 = "";
		string resultsfor9 = "";
		string resultsfor10 = "";

		int charPosition;

		int depth;

		/// <summary>
		/// patternposition k holds the zero-based index of the kth occurrence in the original text.
		/// </summary>
		int patternposition1;
		int patternposition2;
		int patternposition3;
		int patternposition4;
		int patternposition5;
		int patternposition6;
		int patternposition7;
		int patternposition8;
		int patternposition9;
		int patternposition10;


	[PellelixInput("Text to Parse")][PellelixOutput("Text Parsed")]
	public string TextToParse
		{
		get {return texttoparse;}
		set {texttoparse = value;}
		}


	[PellelixInput("Character Desired")][PellelixOutput("Character Searched")]
	public string Character
		{
		get {return character;}
		set {character = value;}
		}


	[PellelixInput("Occurrence of Desired Character (1-10)")][PellelixOutput("Occurrence Searched")]
	public int Depth
		{
		get {return depth;}
		set {depth = value;}
		}


	[PellelixMethod]
	public void findCharacterOccurrence()
	{
		// Set to 1 on each call, it is both the one-character step past a match and the base that
		// turns a zero-based index into the 1-based output position.
		charPosition = 1;

		// When no further occurrence exists IndexOf returns -1, so Substring(0) returns the
		// remaining text unchanged and the chain does not throw when occurrences run out; the
		// switch guard keeps those repeated values from being used.
		resultsfor1 = texttoparse.Substring(texttoparse.IndexOf(character) + charPosition);
		resultsfor2 = resultsfor1.Substring(resultsfor1.IndexOf(character) + charPosition);
		resultsfor3 = resultsfor2.Substring(resultsfor2.IndexOf(character) + charPosition);
		resultsfor4 = resultsfor3.Substring(resultsfor3.IndexOf(character) + charPosition);
		resultsfor5 = resultsfor4.Substring(resultsfor4.IndexOf(character) + charPosition);
		resultsfor6 = resultsfor5.Substring(resultsfor5.IndexOf(character) + charPosition);
		resultsfor7 = resultsfor6.Substring(resultsfor6.IndexOf(character) + charPosition);
		resultsfor8 = resultsfor7.Substring(resultsfor7.IndexOf(character) + charPosition);
		resultsfor9 = resultsfor8.Substring(resultsfor8.IndexOf(character) + charPosition);
		resultsfor10 = resultsfor9.Substring(resultsfor9.IndexOf(character) + charPosition);

		patternposition1 = texttoparse.IndexOf(character);
		// Each later index adds the previous index, the offset within the shorter remainder and
		// the skipped character, e.g. "a,b,c" with "," gives 1, then 1 + 1 + 1 = 3.
		patternposition2 = patternposition1 + resultsfor1.IndexOf(character) + charPosition;
		patternposition3 = patternposition2 + resultsfor2.IndexOf(character) + charPosition;
		patternposition4 = patternposition3 + resultsfor3.IndexOf(character) + charPosition;
		patternposition5 = patternposition4 + resultsfor4.IndexOf(character) + charPosition;
		patternposition6 = patternposition5 + resultsfor5.IndexOf(character) + charPosition;
		patternposition7 = patternposition6 + resultsfor6.IndexOf(character) + charPosition;
		patternposition8 = patternposition7 + resultsfor7.IndexOf(character) + charPosition;
		patternposition9 = patternposition8 + resultsfor8.IndexOf(character) + charPosition;
		patternposition10 = patternposition9 + resultsfor9.IndexOf(character) + charPosition;

			// A depth outside 1 to 10, or past the number of occurrences, matches no case, which
			// leaves Results empty and the position at 1.
			switch (texttoparse.Split(new string[] { character }, StringSplitOptions.None).Length - 1 < depth ? 0 : depth)
			{

				case 1:
					// The text before the occurrence and the text after it are joined by ";",
					// which takes the place of the matched character.
					resultsText = texttoparse.Substring(0, patternposition1) + ";" + resultsfor1;
					charPosition = charPosition + patternposition1;
				break;

				case 2:
					// E.g. "a,b,c" with "," at depth 2 gives "a,b;c" and a position of 1 + 3 = 4.
					resultsText = texttoparse.Substring(0, patternposition2) + ";" + resultsfor2;
					charPosition = charPosition + patternposition2;
				break;

				case 3:
					resultsText = texttoparse.Substring(0, patternposition3) + ";" + resultsfor3;
					charPosition = charPosition + patternposition3;
				break;

				case 4:
					resultsText = texttoparse.Substring(0, patternposition4) + ";" + resultsfor4;
					charPosition = charPosition + patternposition4;
				break;

				case 5:
					resultsText = texttoparse.Substring(0, patternposition5) + ";" + resultsfor5;
					charPosition = charPosition + patternposition5;
				break;

				case 6:
					resultsText = texttoparse.Substring(0, patternposition6) + ";" + resultsfor6;
					charPosition = charPosition + patternposition6;
				break;

				case 7:
					resultsText = texttoparse.Substring(0, patternposition7) + ";" + resultsfor7;
					charPosition = charPosition + patternposition7;
				break;

				case 8:
					resultsText = texttoparse.Substring(0, patternposition8) + ";" + resultsfor8;
					charPosition = charPosition + patternposition8;
				break;

				case 9:
					resultsText = texttoparse.Substring(0, patternposition9) + ";" + resultsfor9;
					charPosition = charPosition + patternposition9;
				break;

				case 10:
					resultsText = texttoparse.Substring(0, patternposition10) + ";" + resultsfor10;
					charPosition = charPosition + patternposition10;
				break;

			}

			}

			[PellelixOutput("Results", Description="Text Before and After the Occurrence of the Desired Character")]
				public string Results
				{
					get { return this.resultsText; }
				}

			[PellelixOutput("Position of Desired Character", Description="The position within the text for the input character")]
				public int CharacterPosition
				{
					get { return this.charPosition; }
				}

}

}
