/*
 * Supplies the credit side of the simulation. Once per setup, after the credit inventory receives
 * unique IDs, one effect list is built for each alternative. Each list holds ordinary loans, bonds
 * and liability loans through UWertEffectKredite, plus an ABS or mezzanine effect for each
 * non-overdraft credit whose first phase is of that type. For every alternative period those
 * effects are attached. The overdraft illiquidity check then replaces the condition source and
 * becomes the source of the free-liquidity result.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using norlebex.Divers;
using teldarel.data;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;

using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using System.Windows.Forms;
using Evdavik.Aggr;

namespace norlebex.UWert
{
    public class KreditComponent : SimComponent
    {
        /// <summary>
        /// Holds one effect list per alternative, indexed like setup.Alternative. It is filled in
        /// CreateComponent and read in CreateEffects, so CreateComponent must run first.
        /// </summary>
        protected List<IEnumerable<Effect>> kredite;


        public override void CreateComponent(SimSetup setup)
        {
            // IDs are assigned before any effect is created, because effect credits are built from
            // bk.id in CreateKredit.
            setup.Context.Get<KreditDoc>(KS.KreditDoc).kreditinventar.CreateUniqueIDs(1);
            kredite = new List<IEnumerable<Effect>>();
            for (int a = 0; a < setup.MaxAlternatives; a++)
                kredite.Add(CreateEffectKredit(setup.Context, a, setup.Alternative[a].PeriodCount));

        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            // The same effect instances serve every period of an alternative.
            ini.AddEffect(kredite[ini.Alternative].ToArray());
            // Requires ini.Normalizer to be set already to a Normalizer; otherwise the as-cast
            // yields null and this line throws. The interest component is passed as the overdraft
            // limit provider only if it implements IDispoRahmenProvider, otherwise null is passed.
            IlliquiditaetDispo ili = new IlliquiditaetDispo(
                setup.Context.Get<KreditDoc>(KS.KreditDoc).Dispoparameter,
                (ini.Normalizer as Normalizer).ComputeZinsaufwand as IDispoRahmenProvider);
            ini.ConditionInitializer.ReplaceConditionSource(ili);

            ResultRequest rr = new ResultRequest("MFreieLiquiditaet", ini);
            rr.Source = ili;
            // The existing free-liquidity result is removed first, so the request fed by the
            // illiquidity check replaces it rather than sitting beside it under the same name.
            ini.ResultInitializer.RemoveResult("MFreieLiquiditaet");
            ini.ResultInitializer.AddResult(rr);
        }


        protected IEnumerable<Effect> CreateEffectKredit(SimulationContext context, int Alternative, int years)
        {
            SimSetup setup = context.Get<SimSetup>(Ctx.Setup);
            KreditDoc kd = context.Get<KreditDoc>(KS.KreditDoc);
            UWertEffectKredite ek = new UWertEffectKredite(
                setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI));
            // SimKredite may return null or an empty array. The loan effect is created and added
            // only when there are credits to simulate, while ABS and mezzanine effects are
            // appended regardless.
            EffectKredite.XKredit[] ekred = kd.SimKredite(ek, years, Alternative);
            List<Effect> xliste = new List<Effect>();
            if (ekred != null && ekred.Length > 0)
            {
                ek.Create(ekred);
                xliste.Add(ek);
            }

            xliste.AddRange(
                CreateABS(kd.kreditinventar, kd.ZinsParam(),
                          setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI),
                          Alternative, 
                          KSSetup.Dispokennzahlen().Find(kd.Dispoparameter.abskennzahl)).Cast<Effect>());
            xliste.AddRange(
                CreateMezzanine(kd.kreditinventar, kd.ZinsParam(),
                                setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI),
                                Alternative).Cast<Effect>());
            return xliste.ToArray();
        }

        /// <summary>
        /// Builds one mezzanine effect per non-overdraft credit whose first phase is mezzanine,
        /// with the part of a year it runs in each balance interval.
        /// </summary>
        public IEnumerable<EffectMezzanine> CreateMezzanine(Kreditinventar ki, ZinsParam zp,
                                                            IThreadedFaktoreninventar rf,
                                                            int alternative)
        {
            List<EffectMezzanine> liste = new List<EffectMezzanine>();
            var m = MMix.FromIndex(alternative);
            double[] years = new double[zp.Bilanzintervalle.Length];
            foreach (BaseKredit bk in ki.NichtDispoKredite.kredite)
            {
                if (bk.Phasen[0] is PhaseMezzanine)
                {
                    PhaseMezzanine pm = (PhaseMezzanine)bk.Phasen[0];
                    // int.MaxValue marks "not found yet". Until the start interval is seen, every
                    // index counts as before the start and gets 0. If the end date lies beyond the
                    // last interval, end stays int.MaxValue and every interval after the start
                    // counts as a full year.
                    int start = int.MaxValue;
                    int end = int.MaxValue;
                    // A credit beginning before the first balance interval gets no effect, and the
                    // user is told with a message box. Since this method runs for each
                    // alternative, the message appears once per alternative.
                    if (DateTime.Compare(bk.anfang, zp.Bilanzintervalle[0].anfang) < 0)
                        MessageBox.Show(
                            String.Format(
                                Central.Instance.Translator()["VC.MezzanineIgnoriertAnfangsdatumVorPlanungszeitraum"], //Der Mezzanine {0} wird in der Planungsrechnung ignoriert, weil das Anfangsdatum vor dem Planungszeitraum liegt.
                                bk.bezeichnung));
                    else
                    {
                        for (int i = 0; i < zp.Bilanzintervalle.Length; i++)
                        {
                            // start and end are set in the same pass in which they are tested, so
                            // the interval holding the start is already treated as a boundary.
                            // Example: with five intervals, start in 1 and end in 3, years becomes
                            // [0, part, 1, part, 0], where part is the overlap of that interval
                            // with the term. If both dates fall in one interval, only that
                            // interval gets its overlap.
                            if (zp.Bilanzintervalle[i].Contains(bk.anfang)) start = i;
                            if (zp.Bilanzintervalle[i].Contains(bk.Kreditphasen.ende)) end = i;
                            if (i < start | i > end) years[i] = 0.0;
                            else if (i == start | i == end)
                            {
                                Interval anteil = zp.Bilanzintervalle[i].Intersect(bk.Kreditphasen.Laufzeit);
                                years[i] = anteil.LengthInYears;
                            }
                            else years[i] = 1.0;
                        }
                        // If no interval contains the start date, start stays int.MaxValue and
                        // every entry of years is 0.
                        liste.Add(new EffectMezzanine(bk.waehrung, rf,
                                                       bk.nominal, years,
                                                       pm.fremdkapitalanteil,
                                                       ((KreditPhase)pm).Zinssatz,
                                                       pm.CashCoupon,
                                                       start, end));
                    }

                }
            }
            return liste;
        }

        /// <summary>
        /// Uses the same interval split as the mezzanine path, for credits whose first phase is
        /// ABS. Each ABS data object gets the nominal, the year fractions, bonitaetsgrenze, the
        /// boundary indices and the overdraft key figure dk.
        /// </summary>
        public IEnumerable<EffectABS> CreateABS(Kreditinventar ki, ZinsParam zp,
                                                IThreadedFaktoreninventar rf,
                                                int alternative, DispoKennzahl dk)
        {
            List<EffectABS> liste = new List<EffectABS>();
            var m = MMix.FromIndex(alternative);
            double[] years = new double[zp.Bilanzintervalle.Length];
            foreach (BaseKredit bk in ki.NichtDispoKredite.kredite)
            {
                if (bk.Phasen[0] is PhaseABS)
                {
                    int start = int.MaxValue;
                    int end = int.MaxValue;
                    if (DateTime.Compare(bk.anfang, zp.Bilanzintervalle[0].anfang) < 0)
                        MessageBox.Show(
                            String.Format(Central.Instance.Translator()["VC.ABSIgnoriertAnfangsdatumVorPlanungszeitraum"], //Das ABS {0} wird in der Planungsrechnung ignoriert, weil das Anfangsdatum vor dem Planungszeitraum liegt.
                                          bk.bezeichnung));
                    else
                    {
                        for (int i = 0; i < zp.Bilanzintervalle.Length; i++)
                        {
                            if (zp.Bilanzintervalle[i].Contains(bk.anfang)) start = i;
                            if (zp.Bilanzintervalle[i].Contains(bk.Kreditphasen.ende)) end = i;
                            if (i < start | i > end) years[i] = 0.0;
                            else if (i == start | i == end)
                            {
                                Interval anteil = zp.Bilanzintervalle[i].Intersect(bk.Kreditphasen.Laufzeit);
                                years[i] = anteil.LengthInYears;
                            }
                            else years[i] = 1.0;
                        }
                        PhaseABS pm = (PhaseABS)bk.Phasen[0];
                        ZinsDefinition zinsdef = ((KreditPhase)pm).Zinssatz;
                        DataAbs dataabs = new DataAbs(bk.nominal, years,pm.bonitaetsgrenze, start, end, dk);
                        liste.Add(new EffectABS(bk.waehrung, rf, zinsdef, dataabs));
                    }
                }
            }
            return liste;
        }
    }

    public class UWertEffectKredite : EffectKredite
    {
        public UWertEffectKredite(IThreadedFaktoreninventar faktoren) : base(faktoren)
        {
        }

        public override EffectKredite.XKredit CreateKredit(BaseKredit bk, KreditDoc.KreditInitializer ini)
        {
            // The bond check comes first, so a credit whose first phase is a bond becomes a bond
            // even if flagged Haftungskredit; every other credit becomes an ordinary loan.
            if (bk.Phasen[0] is PhaseAnleihe) return new EffectKredite.Anleihe(bk.id, bk.waehrung,ini);
            else if (bk.Haftungskredit) return new EffectKredite.HaftungsKredit(bk.id, bk.waehrung,ini);
            return new EffectKredite.Kredit(bk.id, bk.waehrung,ini);
        }

        public override void Claim(EffectedPositions ep)
        {
            base.Claim(ep);
            // Besides the base claims, the non-overdraft interest expense position is registered
            // as an action input.
            ep.Add("zinsaufwendungenNonDispo", op.actioninput, 0xFFFF);
        }
    }
}
