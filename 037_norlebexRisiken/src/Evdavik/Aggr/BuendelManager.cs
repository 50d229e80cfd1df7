/*
 * Builds the insurance side of the instrument bundles from the document's insurance member. For an
 * alternative index it collects, into one mix, each insurance whose mix flags include that index.
 * It also exposes all insurances as a single instrument group. A document without that member
 * gives empty mixes and no group.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Aggr;
using Evdavik.Documents;

namespace norlebex.Risiken.Versicherung
{
    /// <summary>The insurance mixes: the document's insurances, each in the mixes its flags name.</summary>
    public class VersicherungsBuendelManager : BuendelManager
    {
        /// <summary>
        /// Gives null, not an error, when the document has no insurance member; both overrides
        /// check for this.
        /// </summary>
        static teldarel.data.Versicherungen Versicherungen(IReadonlyDoc doc) => doc.Member.ContainsKey(RI.Versicherungen.ID) ? doc.Get(RI.Versicherungen) : null;

        public override InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc)
        {
            var m = new InstrumentenBuendel.Mix(mix);
            var vs = Versicherungen(doc);
            // Without insurances the mix keeps its index but has no members (IsEmpty is true).
            if (vs != null)
                foreach (var v in vs.items.Where(v => v.IsIndexInMix(mix)))
                    m.Add(vs, v);
            return m;
        }

        public override IEnumerable<InstrumentGroup> Lines(IReadonlyDoc doc)
        {
            var vs = Versicherungen(doc);
            // No group is yielded at all, rather than an empty one.
            if (vs == null) yield break;
            yield return new InstrumentGroup("Versicherungen", vs.items.Select(v => new InstrumentGroupMember(v, v.MixMemberName)));
        }
    }
}
