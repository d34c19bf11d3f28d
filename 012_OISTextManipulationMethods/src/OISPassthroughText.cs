/*
 * Holds one string that is both input and output, so a value set on TextToPass reads back
 * unchanged.
 */
using Pellelix.QuickIntegrationKit;

namespace OISTextManipulationMethods {
[PellelixObject("Passthrough Text", ShowFilters=false)]
public class OISPassthroughText
{

	string texttopass = "";

	[PellelixInput("Text to Pass or Manipulate")][PellelixOutput("Text Passed Through")]
	public string TextToPass
		{
		get {return texttopass;}
		set {texttopass = value;}
		}

}

}
