using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Sim;
using Evdavik.BasicApp;
//using Surveys;
using Evdavik;
using static teldarel.MJPlanung.FinanzratingFunction;
using teldarel.data;
using teldarel.rating;
namespace norlebex.gesamtrating {
	[OptionsPage("GesamtratingProjekt", "GesamtratingProjekt")]
	public class RatingOptionsPage: OptionsPageDefinition {
		public RatingOptionsPage() : base("GesamtratingProjekt", "Gesamtrating") {}
		/// <summary>
		/// The page edits the future-potential data stored under this key, which differs from the
		/// key the extension registers.
		/// </summary>
		public override UserControl CreatePage(IFormOptions form, IDocument doc) =>new RatingPage((FormOptions)form, rconstants.ZukunftspotentialIntern, new SafeWrap<Zukunftspotential>(doc, "TELDAREL.ZPE").Content);
	}
}
