/*
 * Builds simulation effects for credits, one array per alternative. CreateComponent runs first:
 * alternative 0 gets only the effects from CreateEffectKredit. Every later alternative also gets
 * ABS and mezzanine effects built from the "NORLEBEX.KombiKredite" inventory. CreateEffects then
 * adds the prebuilt array for the period's alternative. CreateABS and CreateMezzanine share one
 * rule that splits a credit's term into year shares per balance interval.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Sim;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.Sanierung.Kredite
{
    public class KreditComponent : SimComponent
    {
        /// <summary>
        /// One effect array per alternative, where the list index is the alternative number;
        /// CreateComponent fills it and CreateEffects reads it.
        /// </summary>
        protected List<Effect[]> kredite;
        /// <summary>
        /// Returns one EffectABS per non-dispo credit whose first phase is PhaseABS and which
        /// belongs to the mix of the given alternative.
        /// </summary>
        public IEnumerable<EffectABS> CreateABS(Kreditinventar ki, ZinsParam zp, IThreadedFaktoreninventar rf, int alternative, DispoKennzahl dk)
        {
            List<EffectABS> l_kredite = new List<EffectABS>();
            Mix mix = MMix.FromIndex(alternative);

            // One array serves all credits; the loop below rewrites every element for each credit
            // before DataAbs is built.
            double[] l_anteil = new double[zp.Bilanzintervalle.Length];

            foreach (BaseKredit kredit in ki.NichtDispoKredite.kredite)
            {
                if (kredit.Phasen[0] is PhaseABS && kredit.IsInMix(mix))
                {
                    Int32 Index0 = Int32.MaxValue;
                    Int32 Index1 = Int32.MaxValue;

                    // A credit that starts before the first balance interval is reported in a
                    // message box and skipped.
                    if (DateTime.Compare(kredit.anfang, zp.Bilanzintervalle[0].anfang) < 0)
                    {
                        MessageBox.Show(string.Format(Central.Instance.Get(Sole.Translator)["VC.ABSIgnoriertAnfangsdatumVorPlanungszeitraum"], kredit.bezeichnung));
                        continue;
                    }

                    // Index0 and Index1 start at Int32.MaxValue and are set once the loop reaches
                    // the interval holding the start or the end. Example: a credit running from
                    // mid-interval 1 to mid-interval 3 of 5 gives shares [0, ~0.5, 1, ~0.5, 0]. If
                    // no interval holds the end, Index1 stays MaxValue and every interval after
                    // the start gets 1.0.
                    for (int i = 0; i < zp.Bilanzintervalle.Length; i++)
                    {
                        if (zp.Bilanzintervalle[i].Contains(kredit.anfang))
                        {
                            Index0 = i;
                        }

                        if (zp.Bilanzintervalle[i].Contains(kredit.Kreditphasen.ende))
                        {
                            Index1 = i;
                        }
                        if (i < Index0 || i > Index1)
                        {
                            l_anteil[i] = 0.0;
                        }
                        else if (i == Index0 || i == Index1)
                        {
                            // In the start and end intervals, the share is the length in years of
                            // the overlap with the credit term; if both fall in one interval, the
                            // whole term lies in that one overlap.
                            Divers.Interval I = zp.Bilanzintervalle[i].Intersect(kredit.Kreditphasen.Laufzeit);
                            l_anteil[i] = I.LengthInYears;
                        }
                        else
                        {
                            l_anteil[i] = 1.0;
                        }
                    }

                    // The cast holds because the condition above already checked the type of the
                    // first phase.
                    PhaseABS phase = (PhaseABS)kredit.Phasen[0];
                    DataAbs data = new DataAbs(kredit.nominal, l_anteil, phase.bonitaetsgrenze, Index0, Index1, dk);

                    l_kredite.Add(new EffectABS(kredit.waehrung, rf, phase.Zinssatz, data));
                }
            }
            return l_kredite;
        }
        public override void CreateComponent(SimSetup setup)
        {
            KreditDoc kreditDoc = setup.Context.Get(KS.KreditDoc);
            IDocument doc = setup.Context.Get(Ctx.Document);

            kredite = new List<Effect[]>();
            // Entry 0 is added first, so that its list index matches alternative 0; it carries no
            // ABS effects.
            kredite.Add(CreateEffectKredit(setup.Context, 0, setup.Alternative[0].PeriodCount).Cast<Effect>().ToArray());
            // The ABS key figure is looked up once and used for every alternative.
            DispoKennzahl dk = KSSetup.Dispokennzahlen().Find(kreditDoc.Dispoparameter.abskennzahl);
            ZinsParam zp = kreditDoc.ZinsParam();
            // Each alternative from 1 up adds ABS and mezzanine effects from the combined
            // inventory to its credit effects.
            for (int i = 1; i < setup.MaxAlternatives; i++)
            {
                List<Effect> l_kredit = new List<Effect>();
                l_kredit.AddRange(CreateEffectKredit(setup.Context, i, setup.Alternative[i].PeriodCount).Cast<Effect>());
                l_kredit.AddRange(CreateABS((Kreditinventar)doc["NORLEBEX.KombiKredite"], zp, setup.Context.Get(RF.TFI), i, dk).Cast<Effect>());
                l_kredit.AddRange(CreateMezzanine((Kreditinventar)doc["NORLEBEX.KombiKredite"], zp, setup.Context.Get(RF.TFI), i).Cast<Effect>());
                kredite.Add(l_kredit.ToArray());
            }
        }
        /// <summary>
        /// Alternative 0 simulates from the credit document alone, while the others also pass the
        /// combined inventory. The result is the EffectKredite object followed by mezzanine effects
        /// built from the document's own credit inventory.
        /// </summary>
        protected IEnumerable<Effect> CreateEffectKredit(SimulationContext context, int Alternative, int years)
        {
            EffectKredite.XKredit[] kredit;
            SimSetup setup = context.Get<SimSetup>(Ctx.Setup);
            KreditDoc kreditDoc = context.Get(KS.KreditDoc);
            EffectKredite l_kredite = new EffectKredite(setup.Context.Get(RF.TFI));
            if (Alternative == 0)
            {
                kredit = kreditDoc.SimKredite(l_kredite, years, Alternative);
            }
            else
            {
                kredit = kreditDoc.SimKredite(l_kredite, years, (Kreditinventar)kreditDoc.doc["NORLEBEX.KombiKredite"], Alternative);
            }
            if (kredit == null)
            {
                // When SimKredite returns null, the alternative gets no effects at all from this
                // method, not even mezzanine ones.
                return new EffectKredite[0];
            }
            l_kredite.Create(kredit);
            List<Effect> l_set = new List<Effect>() { l_kredite };
            l_set.AddRange(CreateMezzanine(kreditDoc.kreditinventar, kreditDoc.ZinsParam(), setup.Context.Get(RF.TFI), Alternative).Cast<Effect>());
            return l_set.ToArray();
        }
        /// <summary>
        /// Needs CreateComponent first, and ini.Alternative must be lower than the number of arrays
        /// it built.
        /// </summary>
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            foreach (Effect e in kredite[ini.Alternative])
            {
                ini.AddEffect(e);
            }
        }
        /// <summary>
        /// Selects non-dispo credits by the type of their first phase only, and uses the same start
        /// check and year-share rule as CreateABS.
        /// </summary>
        public IEnumerable<EffectMezzanine> CreateMezzanine(Kreditinventar ki, ZinsParam zp, IThreadedFaktoreninventar rf, int alternative)
        {
            List<EffectMezzanine> l_kredite = new List<EffectMezzanine>();
            Mix mix = MMix.FromIndex(alternative);

            double[] l_anteil = new double[zp.Bilanzintervalle.Length];

            foreach (BaseKredit kredit in ki.NichtDispoKredite.kredite)
            {

                if (kredit.Phasen[0] is PhaseMezzanine phase)
                {
                    Int32 Index0 = Int32.MaxValue;
                    Int32 Index1 = Int32.MaxValue;

                    if (DateTime.Compare(kredit.anfang, zp.Bilanzintervalle[0].anfang) < 0)
                    {
                        MessageBox.Show(string.Format(Central.Instance.Get(Sole.Translator)["VC.MezzanineIgnoriertAnfangsdatumVorPlanungszeitraum"], kredit.bezeichnung));
                        continue;
                    }

                    for (int i = 0; i < zp.Bilanzintervalle.Length; i++)
                    {
                        if (zp.Bilanzintervalle[i].Contains(kredit.anfang))
                        {
                            Index0 = i;
                        }

                        if (zp.Bilanzintervalle[i].Contains(kredit.Kreditphasen.ende))
                        {
                            Index1 = i;
                        }
                        if (i < Index0 || i > Index1)
                        {
                            l_anteil[i] = 0.0;
                        }
                        else if (i == Index0 || i == Index1)
                        {
                            Divers.Interval I = zp.Bilanzintervalle[i].Intersect(kredit.Kreditphasen.Laufzeit);
                            l_anteil[i] = I.LengthInYears;
                        }
                        else
                        {
                            l_anteil[i] = 1.0;
                        }
                    }
                    
                    // Each effect gets the credit's currency and nominal amount, the year shares
                    // and interval indices, and the phase's debt share, interest rate and cash
                    // coupon.
                    EffectMezzanine effectMezz = new EffectMezzanine(kredit.waehrung, rf, kredit.nominal, l_anteil, phase.fremdkapitalanteil, phase.Zinssatz, phase.CashCoupon, Index0, Index1);
                    l_kredite.Add(effectMezz);
                }
            }
            return l_kredite;
        }
    }
}
