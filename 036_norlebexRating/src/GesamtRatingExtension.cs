/*
 * Registers two cached computed document members, GesamtRatingLight and GesamtRatingLightPlanung.
 * Each member builds its rating object from the document, a fresh BaseGesamtRating and the
 * self-rating stored under RAPRO.Selfrating. The two differ only in the rating class they create:
 * the planning one reads planned financial figures. RatingCockpitReport reads the
 * GesamtRatingLight member.
 */
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Basics;

using Evdavik.Elements;
using Evdavik.Elements.Table;

using Evdavik.Documents;
using Evdavik.Aggr;

using Evdavik.Render;
using Evdavik.Controls;
// using Evdavik.Basics.Statistic;

using teldarel.rating;

namespace norlebex.Rating
{
	[ExtensionAttribute("GesamtratingLight", "Gesamtrating Light")]
	[GesamtRatingAttribute("GesamtRatingLight","Gesamtrating Selbsteinschätzung")]
	public class GesamtRatingExtension : Extension
	{
		public GesamtRatingExtension() : base()
		{
			m_DisplayName = "RIKO Gesamtrating";

			// The key string given here is the member name that other code looks up in the
			// document. Changing it breaks lookups such as Document["GesamtRatingLight"].
			AddSpecification(new CachedComputedMemberSpecification<BaseRatingData,GesamtRatingMember>("GesamtRatingLight"));
			AddSpecification(new CachedComputedMemberSpecification<BaseRatingData, GesamtRatingMemberPlanung>("GesamtRatingLightPlanung"));
		}
	}

	public class GesamtRatingMember : IComputedMember<BaseRatingData>
	{
		protected IDocument m_doc;

		public void SetDocument(IDocument doc) { m_doc = doc; }

		public BaseRatingData Compute()
		{
			// SetDocument must be called before Compute, because m_doc is dereferenced here. A
			// missing or differently typed RAPRO.Selfrating entry becomes null through the as
			// cast. RatingDataLight then reports NaN for every self-rated score.
			return new RatingDataLight(m_doc, BaseGesamtRating.CreateGesamtRating(), m_doc["RAPRO.Selfrating"] as SelfRatingData);
		}
	}

	public class GesamtRatingMemberPlanung : IComputedMember<BaseRatingData>
	{
		protected IDocument m_doc;

		public void SetDocument(IDocument doc) { m_doc = doc; }

		public BaseRatingData Compute()
		{
			return new RatingDataLightPlanung(m_doc, BaseGesamtRating.CreateGesamtRating(), m_doc["RAPRO.Selfrating"] as SelfRatingData);
		}
	}
}
