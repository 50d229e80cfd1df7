/*
 * Registers the "Strategiedimensionen" options page under "StraPos". It builds a
 * StrategiedimensionenPage from the document's "NORLEBEX.SI" inventory using config name
 * "NORLEBEX.Strategien".
 */
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.StraPos
{
	[OptionsPageAttribute("StraPos", "Strategiedimensionen")]
	public class SDPageDefinition : OptionsPageDefinition
	{
	  public SDPageDefinition()
			: base("StraPos", "Strategiedimensionen")
		{
		}

		public override System.Windows.Forms.UserControl CreatePage(IFormOptions form, Evdavik.Documents.IDocument doc)
		{
			// Throws if the member is not a Strategieinventar.
			return new StrategiedimensionenPage(form, (Strategieinventar) doc["NORLEBEX.SI"], "NORLEBEX.Strategien");
		}
	}
}
