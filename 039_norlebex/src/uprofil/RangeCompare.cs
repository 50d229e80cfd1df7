using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;

namespace norlebex.uprofil
{
	/// <summary>
	/// Versions of the planning to compare ratios with: here the plan with all measures of the
	/// document (interest rate, measures, remaining costs only in alternative 0, normaliser), in
	/// the same order as the financial rating of the plan uses them.
	/// </summary>
	public static class RangeCompare
	{
		public static ModificationList MitMassnahmen(IDocument doc)
		{
			var ml = new ModificationList(Central.Instance.Translator()["Alle Massnahmen"]);
			var zinssatz = FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENZINSSATZ.Name)?.Content;
			var massnahmen = FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION.Name)?.Content;
			var restwerte = FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN.Name)?.Content;
			var normalizer = FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENNORMALIZER.Name)?.Content;
			if (zinssatz != null) ml.Add(zinssatz);
			if (massnahmen != null) ml.Add(massnahmen);
			if (restwerte != null) ml.Add(restwerte, 0, 0);
			if (normalizer != null) ml.Add(normalizer);
			return ml;
		}
	}
}
