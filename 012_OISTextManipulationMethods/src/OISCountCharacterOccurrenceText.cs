/*
 * Counts how many characters of TextToParse equal Character, by exact case-sensitive comparison,
 * and exposes the total as OccurrenceCount after countOccurrence runs.
 */
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("Count Character Occurrence Text", ShowFilters=false)]
public class OISCountCharacterOccurrenceText
{

	string texttoparse = "";
	char character;

	int occurrencesFound;

	[PellelixInput("Text to Parse")][PellelixOutput("Text Parsed")]
	public string TextToParse
		{
		get {return texttoparse;}
		set {texttoparse = value;}
		}


	[PellelixInput("Character Desired")][PellelixOutput("Character Searched")]
	public char Character
		{
		get {return character;}
		set {character = value;}
		}


	[PellelixMethod]
	public void countOccurrence()
	{
		// An empty text adds nothing; each call adds to the running total in occurrencesFound,
		// e.g. "banana" with 'a' adds 3.
		foreach( char ch in texttoparse )
		{
			if( character == ch )
				occurrencesFound++;
		}
	}

		[PellelixOutput("Total Occurrence Count", Description="Total Number of Desired Character Occurrences Found within the Input string")]
		public int OccurrenceCount
		{
			get { return this.occurrencesFound; }
		}
}

}
