/*
 * Uses the planned financial figures (UP.FinanzkennzahlenPlanung) in place of the actual ones. All
 * other inputs come from RatingDataLight unchanged.
 */
using teldarel.data;
using teldarel.rating;

using Evdavik.Documents;

namespace norlebex.Rating
{
	public class RatingDataLightPlanung : RatingDataLight
	{
		public RatingDataLightPlanung(IDocument doc, BaseGesamtRating bgr, SelfRatingData srd) 
			: base(doc, bgr, srd)
		{
		}

		public override MehrjahresFinanzrating Finanzrating()
		{
			return m_unt.doc.Get<MehrjahresFinanzrating>(UP.FinanzkennzahlenPlanung);
		}
	}
}
