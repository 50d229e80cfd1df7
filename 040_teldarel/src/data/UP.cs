/*
 * Central keys for document members, each binding a string key to the type stored under it.
 * Branche and Bank both hold rating. Finanzkennzahlen and FinanzkennzahlenPlanung both hold
 * MehrjahresFinanzrating, under separate keys.
 */
namespace teldarel.data
{
	using Evdavik.Documents;

	public static class UP
	{
		public static DocMbr<rating> Branche = "TELDAREL.Branche";

		public static DocMbr<rating> Bank = "TELDAREL.Bank";

		public static DocMbr<erfolgspotentiale.Erfolgspotential> EP = "TELDAREL.EP";

		public static DocMbr<Allgemeines> Allgemeines = "TELDAREL.Allg";

		public static DocMbr<TrendCharts> TrendCharts = "TELDAREL.TC";

		public static DocMbr<Wertschoepfungskette> Wertschoepfungskette = "TELDAREL.WK";

		public static DocMbr<MehrjahresFinanzrating> Finanzkennzahlen = "Finanzkennzahlen";

		public static DocMbr<MehrjahresFinanzrating> FinanzkennzahlenPlanung = "FinanzkennzahlenPlanung";

		public static DocMbr<Branchenkennzahl> Branchenkennzahl = "TELDAREL.BKZ";
	}
}
