/*
 * Extends the credit-side bundle manager with leasing instruments. InstrumenteToMix starts from
 * the base mix and adds each leasing attached to an asset and each standalone leasing whose index
 * is in the mix. Lines appends to the base groups one group per asset that has instruments, then
 * one group named Leasing. Both helpers are iterators, so the document is read only when the
 * result is enumerated.
 */
using Evdavik.Aggr;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Documents;
using norlebex.Anlagespiegel;
using teldarel.data;
using Evdavik.Services;
using static Evdavik.Central;

namespace norlebex.FinanzNav
{
    public class RatNavBuendelManager : norlebex.KreditSpiegel.RatNavBuendelManager
    {
        public override InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc)
        {
            InstrumentenBuendel.Mix m = base.InstrumenteToMix(mix, doc);

            foreach (Anlage anlage in doc.Get<Anlageinventar>(AnlageDoc.Anlagespiegel).Anlagen)
                if (anlage.Instrumente.Length > 0)
                {
                    // foreach casts each instrument to Leasing, so any other type in Instrumente
                    // throws InvalidCastException.
                    foreach (Leasing l in anlage.Instrumente)
                        if (l.IsIndexInMix(mix))
                            m.Add(anlage, l);
                }

            LeasingInventar leasingInv = doc.Get<LeasingInventar>(AnlageDoc.Leasinginventar);
            // Standalone leasings are added with the leasing inventory as owner instead of an
            // asset.
            foreach (NormalLeasing l in leasingInv.leasing)
                if (l.IsIndexInMix(mix))
                    m.Add(leasingInv, l);

            return m;
        }

        public override IEnumerable<BuendelManager.InstrumentGroup> Lines(IReadonlyDoc doc)
        {
            return base.Lines(doc).Concat(
				LinesAnlagenLeasing(doc).Concat(
				LinesLeasing(doc)));
        }

        protected IEnumerable<BuendelManager.InstrumentGroup> LinesAnlagenLeasing(IReadonlyDoc doc) 
        {
			Anlageinventar anlagenInv = doc.Get<Anlageinventar>(AnlageDoc.Anlagespiegel);
			// alle Anlagen unabhängig ob ein oder Ausgewählt sollen angezeigt werden
			List<BuendelManager.InstrumentGroupMember> members = new List<BuendelManager.InstrumentGroupMember>();
			
			foreach (Anlage anlage in anlagenInv.Anlagen) 
			{
				if (anlage.Instrumente.Length == 0)
					continue;

				// Cleared for each asset so that a group receives only this asset's leasings.
				members.Clear();
				foreach (Leasing l in anlage.Instrumente) 
					members.Add(new BuendelManager.InstrumentGroupMember(l, string.Format(_CentralServices.Translator(Evdavik.Central.Instance)["VC.SaleAndLeaseBack"], l.bezeichnung), false));

				if (members.Count > 0) 
					yield return new BuendelManager.InstrumentGroup(anlage.bezeichnung, members);
			}
        }

		protected IEnumerable<BuendelManager.InstrumentGroup> LinesLeasing(IReadonlyDoc doc) 
        {
            List<BuendelManager.InstrumentGroupMember> members = new List<BuendelManager.InstrumentGroupMember>();

            foreach (NormalLeasing l in doc.Get<LeasingInventar>(AnlageDoc.Leasinginventar).leasing)
                members.Add(new BuendelManager.InstrumentGroupMember(l, string.Format("Leasing {0}", l.bezeichnung), false));

            // The Leasing group is yielded only when the inventory holds at least one leasing.
            if (members.Count > 0)
                yield return new BuendelManager.InstrumentGroup("Leasing", members);
	    }
    }
}
