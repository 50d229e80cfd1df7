/*
 * Sets up interest handling for the overdraft facility. For every alternative and period, a
 * DispoZinsaufwand is created up front. Each one is bound to the end date of that period's balance
 * interval and to positions for overdraft interest, liquid funds and bank liabilities. Per period,
 * two normalizers are added; they share the interest expense, the interest income on liquid funds
 * and the negative bank liability handling, and the interest component registers its drawdown
 * results. UwertJARelation reads external non-overdraft liabilities from the position of that name
 * and reports the other non-overdraft amounts as zero.
 */
using norlebex.Massnahmen;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Properties;
using Evdavik.Sim;
// using Evdavik.Summary;

namespace norlebex.UWert
{
    public class UWertKreditNormalizerComponent : SimComponent
    {
        /// <summary>
        /// Indexed [alternative][period]. CreateEffects looks up the entry for ini.Alternative and
        /// ini.Period, so CreateComponent must have filled it.
        /// </summary>
        protected NormalizerComponent[][] zinsaufwandlist;


        public override void CreateComponent(SimSetup setup)
        {
            KreditDoc kd = setup.Context.Get<KreditDoc>(KS.KreditDoc);
            zinsaufwandlist = new NormalizerComponent[setup.MaxAlternatives][];
            // The interest parameters cover setup.MaxPeriods intervals, so each alternative's
            // PeriodCount must fit within them for the indexing below.
            ZinsParam zp = new ZinsParam(kd.faktoreninventar, kd.Planungen, setup.MaxPeriods);
            IThreadedFaktoreninventar tfi = setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI);
            Kreditinventar kreditinventar = kd.kreditinventar;
            for (int a = 0; a < setup.MaxAlternatives; a++)
            {
                zinsaufwandlist[a] = new NormalizerComponent[setup.Alternative[a].PeriodCount];
                for (int p = 0; p < setup.Alternative[a].PeriodCount; p++)
                {
                    // Each period gets its own instance, closing at the end of that period's
                    // balance interval.
                    DispoZinsaufwand dzr = new DispoZinsaufwand(
                        zp,
                        kreditinventar,
                        zp.Bilanzintervalle[p].ende,
                        kd.Dispoparameter,
                        tfi,
                        new UwertJARelation
                        {
                            zinsaufwand = "zinsaufwendungenDispo",
                            liquideMittelAusgleich = "liquideMittel",
                            verbindlichkeitenAusgleich = "verbindlichkeitenBanken"
                        }, false, new DispoSplitterSimple());
                    zinsaufwandlist[a][p] = dzr;
                }
            }
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            IThreadedFaktoreninventar tfi = setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI);
            Normalizer n = new Normalizer();
            n.ComputeZinsaufwand = zinsaufwandlist[ini.Alternative][ini.Period];
            // Thesaurierung is left null, so this normalizer applies no retention.
            n.Thesaurierung = null;
            LiMiZinsertragJARelation lzr = new LiMiZinsertragJARelation
                                               {
                                                   zinsertrag = "zinsertraegeLiMi",
                                                   zinssatz = "EUR12M",
                                                   Limi = "liquideMittel"
                                               };
            // A configured relation overrides the default one, which books income on liquideMittel
            // at the EUR12M rate into zinsertraegeLiMi.
            if (RFSetup.Configuration.LiMiZinsertrag != null) lzr = RFSetup.Configuration.LiMiZinsertrag;
            n.ComputeZinsertrag = new LiMiZinsertrag(tfi, lzr);
            n.NegativeBankverbindlichkeiten = new GeneralNegativeBankverbindlichkeiten(new NegativeBVJARelation());
            ini.AddEffect(n);
            // The second normalizer reuses the very same component instances, so both work on
            // identical interest state; only its rank of 750 differs.
            Normalizer uead = new Normalizer();
            uead.ComputeZinsaufwand = n.ComputeZinsaufwand;
            uead.Thesaurierung = null;
            uead.ComputeZinsertrag = n.ComputeZinsertrag;
            uead.NegativeBankverbindlichkeiten = n.NegativeBankverbindlichkeiten;
            uead.Rank = 750;
            ini.AddEffect(uead);
            ((DispoZinsaufwand)n.ComputeZinsaufwand).RegisterInanspruchnahme(ini.ResultInitializer);
        }
    }

    public class UwertJARelation : JARelation
    {
        /// <summary>
        /// Non-overdraft external liabilities are read directly from the annual statement position
        /// of that name, which ClaimNDVE declares as written.
        /// </summary>
        public override double
            NonDispoVerbindlichkeitenExtern(Jahresabschluss j) => j["NonDispoVerbindlichkeitenExtern"];

        public override string NonDispoVerbindlichkeitenExternFormula() => "NonDispoVerbindlichkeitenExtern";

        public override void ClaimNDVE(EffectedPositions ep) 
            => ep.Add("NonDispoVerbindlichkeitenExtern", op.write, 0xFFFF);

        /// <summary>
        /// Other non-overdraft liabilities and their interest are fixed at zero, so only the
        /// external position contributes.
        /// </summary>
        public override double NonDispoVerbindlichkeiten => 0.0;
        public override double NonDispoZinsaufwand => 0.0;
    }
}
