/*
 * Registers an extension that adds one cached computed-member specification. Under the key
 * MN.MASSNAHMENNORMALIZER it supplies NormalizerMember as an IPeriodModification.
 */
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using norlebex.Massnahmen;

namespace norlebex.FinanzNav
{
    [Extension("FNNormalizer", "FinanzNav Jahresabschlussausgleich")]
    public class JANormalizerExtension : Extension
    {
        public JANormalizerExtension()
        {
            AddSpecification(new CachedComputedMemberSpecification<IPeriodModification, NormalizerMember>(MN.MASSNAHMENNORMALIZER));
        }
    }
}
