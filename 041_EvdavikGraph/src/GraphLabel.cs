/*
 * Holds one label text per language and returns the text matching the current resource culture's
 * two-letter language code.
 */
using Evdavik.Basics;
using System.Xml.Serialization;

namespace Evdavik.Graph
{
public class GraphLabel
{
	[XmlAttribute] public string de;
	[XmlAttribute] public string en;
	[XmlAttribute] public string fr;

	public string Current()
	{
		string lang = Central.Instance.Get<IResourceCulture>(Sole.Resources).Culture.TwoLetterISOLanguageName.ToLower();
		switch (lang)
		{
			case "en": return en;
			case "fr": return fr;
			// Any other language falls back to de.
			default: return de;
		}
	}
}
}
