/*
 * Holds the typed document-member keys, made by casting string IDs to DocMbr handles, that the
 * extension registers and reads from documents.
 */
using Evdavik.Documents;
namespace norlebex.gesamtrating {
	public static class GR {
		public static readonly DocMbr<norlebex.Risiken.ImpactData> ImpactData = (DocMbr<norlebex.Risiken.ImpactData>)"NORLEBEX.URI";
		public static readonly DocMbr<teldarel.data.Zukunftspotential> Zukunftspotential = (DocMbr<teldarel.data.Zukunftspotential>)"NORLEBEX.ZPI";
		public static readonly DocMbr<norlebex.gesamtrating.BaseRatingData> RatingCockpit = (DocMbr<norlebex.gesamtrating.BaseRatingData>)"NORLEBEX.RatingCockpit";
	}
}
