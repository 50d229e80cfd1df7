/*
 * Extends the bundle manager so that restructuring loans, stored separately under the
 * "NORLEBEX.SaniKredite" entry, take part both in instrument mixes and in the listed instrument
 * lines.
 */
using teldarel.data;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.KreditSpiegel
{
    public class SanierungBuendelManager : MyBuendelManager
    {
        /// <summary>
        /// Adds to the base mix the restructuring loans whose mix index matches, read from the
        /// "NORLEBEX.SaniKredite" document entry.
        /// </summary>
        public override Evdavik.Aggr.InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc)
        {
            Evdavik.Aggr.InstrumentenBuendel.Mix mixe = base.InstrumenteToMix(mix, doc);
            Kreditinventar ki = new SafeWrap<Kreditinventar>(doc, "NORLEBEX.SaniKredite").Content;
            foreach (BaseKredit kredit in ki.kredite)
                if (kredit.IsIndexInMix(mix))
                    mixe.Add(ki, kredit);
            return mixe;
        }

        public override IEnumerable<Evdavik.Aggr.BuendelManager.InstrumentGroup> Lines(IReadonlyDoc doc)
        {
            // The base's loan-and-derivative lines come first, followed by an optional loan-mirror
            // section for the restructuring loans, titled "Sanierungs-Kredite".
            return LinesKreditDerivate(doc).Concat(LinesOptionalerKreditspiegel(doc, "NORLEBEX.SaniKredite", "Sanierungs-Kredite"));
        }
    }
}
