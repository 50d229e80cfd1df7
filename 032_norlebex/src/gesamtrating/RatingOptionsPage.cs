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
		/// The page edits the document's internal future-potential weights (the member the extension
		/// creates as a copy of the constants) and its external ones.
		/// </summary>
		public override UserControl CreatePage(IFormOptions form, IDocument doc) =>new RatingPage((FormOptions)form, new SafeWrap<Zukunftspotential>(doc, GR.Zukunftspotential).Content, new SafeWrap<Zukunftspotential>(doc, "TELDAREL.ZPE").Content);
	}
}
