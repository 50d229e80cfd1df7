/*
 * One answer: a question number and an integer score, both stored as XML attributes; any negative
 * score, -1 by default, counts as unanswered.
 */
using System.Xml.Serialization;

// using Evdavik.Presentation;
using Evdavik.Properties;


namespace norlebex.FinanzNav
{
	[XmlType("SFAntwort")]
	public class antwort
	{
		public antwort() : base()
		{
			Antwort = -1;
		}
		public antwort(string nr, int antwort = -1)
		{
			this.nr        = nr;
			this.Antwort   = antwort;
		}
		[XmlAttribute]
		public string nr;
		[XmlAttribute("antwort")]
		public int Antwort;
		public bool IsEmpty() { return Antwort < 0; }

	}


}
