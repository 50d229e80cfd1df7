/*
 * Builds instrument mixes and line groups from the document's RatNav.Kreditspiegel credit
 * inventory.
 */
namespace norlebex.KreditSpiegel
{
	using System.Collections.Generic;
	using System.Linq;

	using Evdavik.Aggr;
	using Evdavik.Documents;

	using teldarel.data;

	public class RatNavBuendelManager : MyBuendelManager
	{
		public override InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc)
		{
			// The base holds the mix's credit instruments and currency hedges.
			InstrumentenBuendel.Mix ret = base.InstrumenteToMix(mix, doc);
			// Every credit whose mix index matches is added on top of what the base call put in.
			Kreditinventar kinv = new SafeWrap<Kreditinventar>(doc, "RatNav.Kreditspiegel").Content;
			foreach (BaseKredit k in kinv.kredite)
				if (k.IsIndexInMix(mix))
					ret.Add(kinv, k);

			return ret;
		}

		public override IEnumerable<BuendelManager.InstrumentGroup> Lines(IReadonlyDoc doc)
		{
			// Lines lists credit derivatives first, then the optional credits, then currency
			// hedges.
			return (LinesKreditDerivate(doc)
				.Concat(LinesOptionalerKreditspiegel(doc, "RatNav.Kreditspiegel", "Optionale Kredite"))
				.Concat(LinesWaehrungsabsicherungen(doc.Get<Waehrungsabsicherungen>(KS.Waehrungsabsicherungen)))
				);
		}
	}
}
