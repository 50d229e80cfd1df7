/*
 * Measures how the restructuring changes the bank's position. AbloeseParameter collects, for one
 * interval, settlement proceeds, waived interest and special repayments from loan-cancellation
 * instruments across the credits passed to Sum. BankRenditen values the credits twice when it is
 * constructed: once with the combined, restructured inventory under simulation alternative 1, and
 * once with the regular inventory under alternative 0. Both valuations use a default rest taken
 * from the simulation findings and an overhang at the first balance-sheet date. The difference
 * between them gives the bank's value change and its return. WktPositiveWertaenderung repeats the
 * valuation for each period and adds up the probabilities of the period pairs in which the
 * restructured value exceeds the regular one.
 */
using norlebex.KreditSpiegel;
using static norlebex.KreditSpiegel.Kreditphasen;
using Evdavik.BaseData;
using Evdavik.Documents;
using teldarel.data;
using Evdavik.Properties;
using Evdavik.Aggr;
using System;
using System.Linq;
namespace norlebex.Sanierung.Kredite
{
    /// <summary>
    /// The totals start at zero and only grow. Calling Sum twice for the same credit counts that
    /// credit twice.
    /// </summary>
    public sealed class AbloeseParameter
    {
        public double Verzicht_alle;
        public double AbloeseSumme_alle;
        public readonly norlebex.Divers.Interval m_int;
        public double SondertilgungAusInstrumenten_alle;
        public AbloeseParameter(norlebex.Divers.Interval interval)
        {
            m_int = interval;
            AbloeseSumme_alle = 0;
            Verzicht_alle = 0;
            SondertilgungAusInstrumenten_alle = 0;
        }
        public void Sum(BaseKredit k, ZinsParam z)
        {
            // Two calls with different ErlassType values fill two separate totals: the overall
            // settlement and the waiver.
            var temp = k.Kreditphasen.Sanierungserloes(m_int, z, ErlassType.Gesamt);
            AbloeseSumme_alle += temp;
            Verzicht_alle += k.Kreditphasen.Sanierungserloes(m_int, z, ErlassType.ZinsEndfaelligkeit);
            foreach (var item in k.Instrumente.OfType<norlebex.KreditSpiegel.KreditLoeschung>())
            {
                // An instrument counts only if it belongs to the regular mix and its effect starts
                // inside this interval. Both its repayment and its settlement are added.
                if (item.IsInMix(teldarel.data.Mix.Regular))
                {
                    if (m_int.Contains(item.AnfangWirkung))
                    {
                        SondertilgungAusInstrumenten_alle += item.Tilgung;
                        SondertilgungAusInstrumenten_alle += item.Abloese;
                    }
                }
            }
        }
    }
    public class BankRenditen
    {

        readonly norlebex.KreditSpiegel.KreditDoc kdoc;
        readonly norlebex.KreditSpiegel.Bewertungskredite kombibewertungskreditinventar;
        readonly norlebex.KreditSpiegel.Kreditinventar kombikreditinventar;
        readonly double KreditwertMitSanierungHB;
        readonly double KreditwertOhneSanierungHB;
        readonly IDocument m_doc;
        readonly Evdavik.Sim.Findings m_sim;
        readonly norlebex.Sanierung.SaniParameter m_sp;
        readonly norlebex.KreditSpiegel.Zinsstruktur m_zs;
        readonly norlebex.KreditSpiegel.Bewertungskredite regularkreditinventar;
        public BankRenditen(IDocument doc)
        {

            m_doc = doc;
            // Findings may be missing. AusfallRest then returns NaN, and that NaN is passed into
            // both valuations.
            m_sim = m_doc.Get<Evdavik.Sim.Findings>(SimResult.Findings);
            norlebex.Sanierung.SaniData sd = m_doc.Get<norlebex.Sanierung.SaniData>(norlebex.Sanierung.Sani.Data);
            m_sp = sd.SaniParameter;
            m_zs = sd.Zinsstruktur;

            kombikreditinventar = new FastWrap<Kreditinventar>(m_doc, "NORLEBEX.KombiKredite").Content;
            kdoc = new norlebex.KreditSpiegel.KreditDoc(doc);
            regularkreditinventar = new norlebex.KreditSpiegel.Bewertungskredite(kdoc.kreditinventar, false);
            kombibewertungskreditinventar = new norlebex.KreditSpiegel.Bewertungskredite(kombikreditinventar.kredite, kdoc.kreditinventar.kredite.Length);

            // The restructured valuation uses noRisiko|Sanierung with alternative 1. The regular
            // valuation uses only noRisiko with alternative 0. Both are fixed when the object is
            // constructed.
            KreditwertMitSanierungHB = norlebex.KreditSpiegel.Bewertung.KreditwertSumme(m_doc,kombibewertungskreditinventar, sd.Zinsstruktur,
                norlebex.KreditSpiegel.Bewertung.options.noRisiko | norlebex.KreditSpiegel.Bewertung.options.Sanierung, AusfallRest(1), Ueberhang());
            KreditwertOhneSanierungHB = norlebex.KreditSpiegel.Bewertung.KreditwertSumme(m_doc,regularkreditinventar, sd.Zinsstruktur,
                norlebex.KreditSpiegel.Bewertung.options.noRisiko, AusfallRest(0), Ueberhang());


        }

        protected double AusfallRest(int alternative)
        {
          return AusfallRest(m_sp, m_sim, alternative);

        }
        /// <summary>
        /// Reads the last simulated period (MaxPeriods − 1) of the chosen alternative. With
        /// EternityFinanzrating it takes the mean of the "FinanzratingPD2" result; otherwise it
        /// takes the probability of the "PD2" likeliness that SaniConditionComponent feeds from the
        /// abort condition. It returns NaN if there are no findings or the entry is missing.
        /// </summary>
        public static double AusfallRest(norlebex.Sanierung.SaniParameter sp, Evdavik.Sim.Findings sim,int alternative)
        {
            if (sim == null)
            {
                return Double.NaN;
            }
            if (sp.EternityFinanzrating)
            {
                var forceResult = sim.Result["FinanzratingPD2", sim.MaxPeriods - 1, alternative];
                if (forceResult != null)
                    return forceResult.mw;
                return double.NaN;
            }
            else
            {
                var likeliness = sim.Likeliness["PD2", sim.MaxPeriods - 1, alternative];
                if (likeliness != null)
                    return likeliness.Probability;
                return double.NaN;
            }
        }
        public double RenditeBank()
        {
            // A negative base value gives NaN. For example, 110 with restructuring and 100 without
            // gives 10 / 100 = 0.1. A base of exactly zero is divided by as it is.
            if (KreditwertOhneSanierungHB < 0)
                return double.NaN;
            return WertaenderungBank() / KreditwertOhneSanierungHB;
        }
        protected double Ueberhang()
        {
            return m_sp.Ueberhang(kdoc.ZinsParam().Bilanzstichtage[0]);
        }
        public double WertaenderungBank()
        {
            return KreditwertMitSanierungHB - KreditwertOhneSanierungHB;
        }

        public double WktPositiveWertaenderung
        {
            get
            {
                int i;
                if (m_sim == null)
                    return Double.NaN;
                // Both arrays have MaxPeriods + 1 slots, and slot i holds the valuation for period
                // i.
                double[] wertohn = new double[m_sim.MaxPeriods + 1];
                double[] wertmit = new double[m_sim.MaxPeriods + 1];

                for (i = 0; i <= m_sim.MaxPeriods; i++)
                {
                    wertohn[i] = norlebex.KreditSpiegel.Bewertung.KreditwertSummeX(i, m_doc,regularkreditinventar,
                        m_zs, norlebex.KreditSpiegel.Bewertung.options.noRisiko, AusfallRest(0), Ueberhang());

                    wertmit[i] = norlebex.KreditSpiegel.Bewertung.KreditwertSummeX(i, m_doc, kombibewertungskreditinventar, 
                        m_zs, norlebex.KreditSpiegel.Bewertung.options.noRisiko | norlebex.KreditSpiegel.Bewertung.options.Sanierung,
                        AusfallRest(1), Ueberhang());
                }
                double result = 0;
                // Checks every pair (i, j) in which the restructured value at period j exceeds the
                // regular value at period i, and adds the probability stored as "V{i+1}W{j+1}".
                // For example, i = 0 and j = 2 read "V1W3". A single missing entry makes the whole
                // result NaN.
                for (i = 0; i <= m_sim.MaxPeriods; i++)
                {
                    for (int j = 0; j <= m_sim.MaxPeriods; j++)
                    {
                        if (wertmit[j] - wertohn[i]> 0)
                        {
                            var l=m_sim.Likeliness[String.Format("V{0}W{1}", (i + 1), (j + 1))];
                            if (l == null)
                                return Double.NaN;   
                            result += l.Probability;
                        }
                    }
                }
                return result;

            }
        }




    }
}
