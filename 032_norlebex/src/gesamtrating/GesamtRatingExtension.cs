/*
 * Registers a NORLEBEX rating extension. Its constructor adds member specifications for a computed
 * rating, the Zukunftspotential weights and the impact data, and it hooks a result-label namer
 * that reads a document's impact data and currency. GesamtRatingMember produces the computed
 * rating from the document it was given. CreateDataObject seeds the Zukunftspotential member with
 * a default object. A separate options page class opens an expert page.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using teldarel.data;
using teldarel.rating;
using Evdavik.Services;
using static teldarel.MJPlanung.FinanzratingFunction;
//using Evdavik.Expressions;
using norlebex.Risiken;
using System.Windows.Forms;
namespace norlebex.gesamtrating {
	[ExtensionAttribute("GesamtratingCockpitProjekt", "Gesamtrating Cockpit Projekt")]
	[GesamtRating("GesamtRatingProjekt", "NORLEBEX Gesamtrating")]
	public class GesamtRatingExtension: Extension {
		public GesamtRatingExtension() {
			m_DisplayName = "NORLEBEX Gesamtrating";
			AddSpecification(new CachedComputedMemberSpecification<BaseRatingData, GesamtRatingMember>(GR.RatingCockpit));
			AddSpecification(GR.Zukunftspotential.DefaultSpecification("NORLEBEXZukunftspotential"));
			AddSpecification(GR.ImpactData.DefaultSpecification("ImpactData"));
			// The namer is built for each document and owner pair, and it reads that document's
			// ImpactData and currency when it is created.
			Central.Instance.Get(ResultLabelRegistry.Key).Add((IReadonlyDoc doc, Evdavik.Formatting.IResultPositionLabel owner)
				=> new UniversalImpact.GefährdungsWktNamer(doc.Get(GR.ImpactData), owner, doc.Currency()), false);
		}
		public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m) {
			// Only the Zukunftspotential member gets an initial object, a Clone of the built-in
			// default. Every other member gets null.
			if(m.MemberName==GR.Zukunftspotential.ID) return rconstants.ZukunftspotentialIntern.Clone();
			return null;
		}
	}

	public class GesamtRatingMember: IComputedMember<BaseRatingData> {
		protected IDocument m_doc;
		/// <summary>
		/// SetDocument has to run before Compute, because Compute builds a
		/// RatingDataCockpitSimulation over m_doc with a new rating from
		/// BaseGesamtRating.CreateGesamtRating.
		/// </summary>
		BaseRatingData IComputedMember<BaseRatingData>.Compute() => new RatingDataCockpitSimulation(m_doc, BaseGesamtRating.CreateGesamtRating());
		void IComputedMember<BaseRatingData>.SetDocument(IDocument doc) => m_doc=doc;
	}
	[OptionsPageAttribute("GesamtRatingExpertProjekt", "Gesamtrating Experten Projekt")]
	public class GesamtratingPageDefinition: Evdavik.BasicApp.OptionsPageDefinition {
		public GesamtratingPageDefinition() : base("GesamtRatingExpertProjekt", "Gesamtrating") { }
		public override UserControl CreatePage(IFormOptions form, IDocument doc) => new GesamtratingExpertPage((Evdavik.BasicApp.FormOptions)form);
	}
}
