using System.Linq;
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
		/// The page edits the document's external future-potential weights of the parts that the report
		/// (ReportGesamtrating) weighs by them, under the parts' ids; the report reads no internal ones.
		/// </summary>
		public override UserControl CreatePage(IFormOptions form, IDocument doc) {
			var parts = new IRatingPart[] { new QualitativesRating(doc), new FinanzratingMW(doc) };
			return new RatingPage((FormOptions)form, null, new SafeWrap<Zukunftspotential>(doc, "TELDAREL.ZPE").Content, parts.Select(p => p.id).ToArray(), parts.Select(p => p.Label).ToArray());
		}
	}
}
