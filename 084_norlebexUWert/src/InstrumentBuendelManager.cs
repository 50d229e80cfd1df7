/*
 * Extends the bundle manager with measures. InstrumenteToMix adds the standard measure, and each
 * measure whose index is in the mix, to the base result. Lines returns the credit derivative
 * groups, then one "Massnahmen" group, then the currency hedge groups.
 */
using norlebex.KreditSpiegel;
using norlebex.Massnahmen;
using Massnahme = norlebex.Massnahmen.Massnahme;
using teldarel.data;
using Evdavik.Aggr;
// using Evdavik.Aggr.BuendelManager;
using Evdavik.Documents;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.UWert
{
	public class InstrumentBuendelManager : MyBuendelManager
	{
		public override InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc)
		{
			InstrumentenBuendel.Mix r = base.InstrumenteToMix(mix, doc);
			Massnahmeinventar m = doc.Get(MN.MASSNAHMEN);
			if (m.Standard.IsIndexInMix(mix)) r.Add(m, m.Standard);
			foreach (Massnahme n in m.Massnahmen)
				if (n.IsIndexInMix(mix)) r.Add(m,n);
			return r;
		}

		public override IEnumerable<InstrumentGroup> Lines(IReadonlyDoc doc)
		{
			return LinesKreditDerivate(doc).Concat(new InstrumentGroup[] { LinesMassnahmen(doc) }).Concat(LinesWaehrungsabsicherungen(doc.Get(KS.Waehrungsabsicherungen)));
		}

		public InstrumentGroup LinesMassnahmen(IReadonlyDoc doc)
		{
			List<InstrumentGroupMember> c = new List<InstrumentGroupMember>();
			Massnahmeinventar m = doc.Get(MN.MASSNAHMEN);
			// The standard measure always comes first, labelled "Standard"; each further measure
			// follows under its bezeichnung.
			c.Add(new InstrumentGroupMember(m.Standard, "Standard"));
			foreach (Massnahme n in m.Massnahmen)
				c.Add(new InstrumentGroupMember(n, n.bezeichnung));
			return new InstrumentGroup("Massnahmen",c);
		}
	}
}
