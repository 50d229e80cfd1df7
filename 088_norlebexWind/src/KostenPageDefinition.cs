/*
 * Registers the "WindKosten" options page, which builds a KostenDefPage from the document's
 * Windpark member and its factor inventory.
 */
using System.Windows.Forms;

using Evdavik.Infrastructure.Attributes;
using Evdavik.BasicApp;
using Evdavik.BaseData;

using norlebex.Risiken;
using norlebex.Risikofaktor;
using norlebex.Investition;

namespace norlebex.Wind
{
	[OptionsPage ("WindKosten", "Kostenstruktur")]
	public class KostenPageDefinition : OptionsPageDefinition
	{
		public KostenPageDefinition ()
			: base ("WindKosten", "Kostenstruktur")
		{
		}

		public override UserControl CreatePage (IFormOptions form, IDocument doc)
		{
			// The direct cast throws if the "NORLEBEX.Wind" member holds something other than a
			// Windpark.
			return new KostenDefPage
				(form
				, (Windpark) doc ["NORLEBEX.Wind"]
				, ((IReadonlyDoc) doc) .Get<Faktoreninventar> (RF.RFI)
				);
		}
	}
}
