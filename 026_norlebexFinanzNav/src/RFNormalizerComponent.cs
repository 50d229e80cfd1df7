/*
 * Gives each simulated period a normalizer that balances it through interest on liquid funds,
 * negative bank liabilities and credit-line interest expense. CreateComponent builds the
 * interest-expense objects in advance, one per alternative and period, each from a credit
 * inventory combined with that alternative's instrument mix. CreateEffects then attaches them, so
 * CreateComponent must run first.
 */
using Evdavik.Documents;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.Formatting;
// using Evdavik.Banking;
using Evdavik.Sim;
using Evdavik.Aggr;
// using Evdavik.Framework.Expr;
using teldarel.data;

// (unused) using p = norlebex.Risikofaktor.RFKeyProviderExtension;
// (unused) using IKindes = Evdavik.Utility.IInstanceCreator;
// (unused) using UPDokument = norlebex.uprofil.data.UProfilDoc;
// (unused) using RFResultsGlobal = norlebex.Risikofaktor.RFResultsGlobal;
using norlebex.KreditSpiegel;

namespace norlebex.FinanzNav
{
    public class RFNormalizerComponent : SimComponent
    {
        /// <summary>
        /// Indexed [alternative][period] and sized from MaxAlternatives and each alternative's
        /// PeriodCount, so ini.Alternative and ini.Period must stay within those ranges.
        /// </summary>
        protected NormalizerComponent[][] zinsaufwandlist;

        public override void CreateComponent(SimSetup setup)
        {
            ZinsaufwandMitSchwankung.OnCreateComponent(setup);

            KreditDoc kdoc = setup.Context.Get<KreditDoc>(KS.KreditDoc);
            
            zinsaufwandlist = new NormalizerComponent[setup.MaxAlternatives][];
            ZinsParam param = new ZinsParam(kdoc.faktoreninventar, kdoc.Planungen, 5);
            var tfi = setup.Context.Get<norlebex.Risikofaktor.IThreadedFaktoreninventar>(norlebex.Risikofaktor.RF.TFI);

            for (int alt = 0; alt < setup.MaxAlternatives; alt++) {
                Kreditinventar kredite;
                if (alt == 0) kredite = kdoc.kreditinventar;
                else kredite = kombikreditinventar(kdoc, MMix.FromIndex(alt));
                zinsaufwandlist[alt] = new NormalizerComponent[setup.Alternative[alt].PeriodCount];
                // Each period uses the end of its matching balance interval, so Bilanzintervalle
                // needs at least as many entries as the alternative has periods.
                for (int per = 0; per < setup.Alternative[alt].PeriodCount; per++)
                    zinsaufwandlist[alt][per] = 
                        new DispoZinsaufwand(param
                        , kredite
                        , param.Bilanzintervalle[per].ende
                        , kdoc.Dispoparameter
                        , tfi
                        , new FNOnlyDispoJARelation()
                        {
                            zinsaufwand = "zinsaufwendungenDispo"
                            , liquideMittelAusgleich = "liquideMittel"
                            , verbindlichkeitenAusgleich = "verbindlichkeitenBanken0"
                        }, false
                        , new DispoSplitterSimple()
                        );
            }
        }

		public override void CreateEffects(Evdavik.Sim.SimSetup setup, Evdavik.Sim.AlternativePeriod ini)
		{
            var tfi = setup.Context.Get<norlebex.Risikofaktor.IThreadedFaktoreninventar>(norlebex.Risikofaktor.RF.TFI);
            // A new Normalizer per period, without Thesaurierung; RFFrame.CreateEffects later
            // reads its ComputeZinsaufwand.
            var norm = new Normalizer();
            ini.Normalizer = norm;
            norm.Thesaurierung = null;
            var relation = new Risikofaktor.LiMiZinsertragJARelation() { zinsertrag = "zinsertraegeLiMi", zinssatz = "EUR12M" };
            norm.ComputeZinsertrag = new Risikofaktor.LiMiZinsertrag(tfi, relation);
            norm.NegativeBankverbindlichkeiten = new GeneralNegativeBankverbindlichkeiten(new NegativeBVJARelation());
            norm.ComputeZinsaufwand = zinsaufwandlist[ini.Alternative][ini.Period];
        }

        protected Kreditinventar kombikreditinventar(KreditDoc kdoc, Mix mix)
        {
            // Applies the mix to the credit inventory, then adds each existing credit from
            // RatNav.Kreditspiegel that IsInMix reports as part of the mix.
            Kreditinventar Bestandsinventar = (Kreditinventar)kdoc.doc["RatNav.Kreditspiegel"];

            var kredit = kdoc.kreditinventar.ApplyInstrumenteMix(kdoc.ZinsParam(), mix);
            foreach (var k in Bestandsinventar.kredite)
                if (k.IsInMix(mix)) kredit.AddKredit(k);
            return kredit;
        }
    }
}
