/*
 * Computes risk costs: equity and bank capital are each charged at their own rate minus the RLZ
 * rate, and TCR adds premiums, net losses, the equity charge and the risk-management expense.
 * RKKExtension registers a default specification under the key RKK.
 */
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;
using Evdavik.Aggr;
using Evdavik.Validation;

namespace norlebex.Risiken
{
    public class RisikoKostenKalkulator
    {
        #region Eigenschaften

        [IsPercent]
        public double EKK { get; set; }

        [IsPercent]
        public double FKK { get; set; }

        [IsPercent]
        public double RLZ { get; set; }

        [IsCurrency]
        public double AufwandRiskmanagement { get; set; }

        #endregion

        public RisikoKostenKalkulator()
        {
            // Rates are stored as fractions, so these defaults are 5 %, 6 % and 10 %.
            RLZ = 0.05;
            FKK = 0.06;
            EKK = 0.1;

            AufwandRiskmanagement = 0;
        }

        public double EKKosten(double EKBedarf)
        {
            // With the defaults, EKBedarf 1,000,000 gives 1,000,000 × (0.10 − 0.05) = 50,000; the
            // result turns negative if EKK drops below RLZ.
            return EKBedarf * (EKK - RLZ);
        }

        public double FKKosten(double vBanken)
        {
            return vBanken * (FKK - RLZ);
        }

        public double TCR(double praemien, double nettoschaeden, double EKBedarf)
        {
            // The bank capital charge from FKKosten is not part of this total.
            return praemien + nettoschaeden + EKKosten(EKBedarf) + AufwandRiskmanagement;
        }
    }

    [Extension("RKK", "Risikokostenkalkulator")]
    public class RKKExtension : Extension
    {
        public RKKExtension()
        {
            AddSpecification(RI.RisikoKostenKalkulator.DefaultSpecification("RKK"));
            m_DisplayName = "Risikokostenkalkulator";
        }
    }
}
