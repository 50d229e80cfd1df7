/*
 * Turns the credit inventory into simulation effects, one array per alternative. CreateComponent
 * fills the shared kredite list: index 0 holds only the reference credit effect from
 * CreateEffectKredit. Each later alternative gathers credit, ABS and mezzanine effects, the last
 * two from CreateABS and CreateMezzanine using that index's mix. CreateEffects hands an
 * alternative period the array at its alternative index, so CreateComponent must run first.
 * CreateABS and CreateMezzanine share one scheme that spreads a credit's term over the
 * balance-sheet intervals as year fractions.
 */
using Evdavik.Sim;
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.KreditSpiegel;
using norlebex.Divers;
using norlebex.Risikofaktor;
using Evdavik.Documents;
using System.Windows.Forms;
using Evdavik.Services;
using static Evdavik.Central;
// using norlebex.uprofil.data;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;

namespace norlebex.FinanzNav
{
    public class KreditComponent : SimComponent
    {
        /// <summary>
        /// Effect arrays indexed by alternative number; filled in CreateComponent and read in
        /// CreateEffects.
        /// </summary>
        protected List<Effect[]> kredite;

        /// <summary>
        /// Builds one ABS effect per credit whose first phase is PhaseABS and which belongs to the
        /// mix of the given alternative; all other credits are passed over.
        /// </summary>
        public IEnumerable<EffectABS> CreateABS(Kreditinventar ki, ZinsParam zp, IThreadedFaktoreninventar rf, int alternative, DispoKennzahl dk)
        {
            List<EffectABS> eabs = new List<EffectABS>();
            Mix mix = MMix.FromIndex(alternative);
            double[] param = new double[zp.Bilanzintervalle.Length];
            foreach (BaseKredit kredit in ki.NichtDispoKredite.kredite)
            {
                if (kredit.Phasen[0] is PhaseABS && kredit.IsInMix(mix))
                {
                    // Both indices stay int.MaxValue until an interval containing the start or end
                    // date is found. An end date beyond the last interval leaves nEnd at
                    // int.MaxValue, so every interval from the start on gets a nonzero weight.
                    int nStart = int.MaxValue;
                    int nEnd = int.MaxValue;
                    // A credit starting before the first planning interval is reported to the user
                    // and skipped, not clipped.
                    if (DateTime.Compare(kredit.anfang, zp.Bilanzintervalle[0].anfang) < 0)
                    {
                        MessageBox.Show(string.Format(_CentralServices.Translator(Evdavik.Central.Instance)["VC.ABSIgnoriertAnfangsdatumVorPlanungszeitraum"], kredit.bezeichnung));
                        continue;
                    }
                    // Start and end indices are set before interval i is classified, so the
                    // interval containing a date counts as a boundary in the same pass. Example
                    // with yearly intervals: a credit running from mid-year 2 to mid-year 4 gives
                    // [0, about 0.5, 1.0, about 0.5, 0].
                    for (int i = 0; i < zp.Bilanzintervalle.Length; i++)
                    {
                        if (zp.Bilanzintervalle[i].Contains(kredit.anfang))
                            nStart = i;
                        if (zp.Bilanzintervalle[i].Contains(kredit.Kreditphasen.ende))
                            nEnd = i;
                        if (i < nStart || i > nEnd)
                            param[i] = 0.0;
                        else if (i == nStart || i == nEnd)
                        {
                            // A boundary interval gets its overlap with the credit term in years,
                            // so a partial year weighs less than 1.0.
                            Interval iStart = zp.Bilanzintervalle[i].Intersect(kredit.Kreditphasen.Laufzeit);
                            param[i] = iStart.LengthInYears;
                        }
                        else
                            param[i] = 1.0;
                    }
                    PhaseABS ps = (PhaseABS)kredit.Phasen[0];
                    DataAbs abs = new DataAbs(kredit.nominal, param, ps.bonitaetsgrenze, nStart, nEnd, dk);
                    eabs.Add(new EffectABS(kredit.waehrung, rf, ps.Zinssatz, abs));
                }
            }
            return eabs;
        }

        public override void CreateComponent(SimSetup setup)
        {
            KreditDoc kdoc = setup.Context.Get<KreditDoc>(KS.KreditDoc);
            IDocument doc = setup.Context.Get<IDocument>(Ctx.Document);

            kredite = new List<Effect[]>();
            // Alternative 0 is the reference and gets only the credit effect, with no ABS or
            // mezzanine effects.
            kredite.Add(new List<Effect>(CreateEffectKredit(setup.Context, 0, setup.Alternative[0].PeriodCount)).ToArray());

            // The ABS ratio is looked up once, by the key stored in the dispo parameters, and
            // shared by all alternatives.
            DispoKennzahl dk = KSSetup.Dispokennzahlen().Find(kdoc.Dispoparameter.abskennzahl);
            ZinsParam zp = kdoc.ZinsParam();

            for (int i = 1; i < setup.MaxAlternatives; i++)
            {
                List<Effect> eff = new List<Effect>();

                eff.AddRange(CreateEffectKredit(setup.Context, i, setup.Alternative[i].PeriodCount));
                eff.AddRange(CreateABS((Kreditinventar)doc["RatNav.Kreditspiegel"], zp, setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI), i, dk));
                eff.AddRange(CreateMezzanine((Kreditinventar)doc["RatNav.Kreditspiegel"], zp, setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI), i));

                foreach (Effect e in eff)
                {
                    throw new InvalidOperationException("die unterscheidung zwischen Reset und Start ist nicht implementiert");
                }

                kredite.Add(eff.ToArray());
            }
        }

        /// <summary>
        /// Wraps the simulated credits of one alternative in a single RatNavEffectKredite, or
        /// returns an empty sequence when SimKredite yields null.
        /// </summary>
        protected IEnumerable<RatNavEffectKredite> CreateEffectKredit(SimulationContext context, int Alternative, int years)
        {
            KreditDoc kdoc = context.Get<KreditDoc>(KS.KreditDoc);

            EffectKredite.XKredit[] xkredit;
            // The effect is created first because SimKredite receives it; Create then loads the
            // returned credits into it.
            RatNavEffectKredite zeff = new RatNavEffectKredite(context.Get<IThreadedFaktoreninventar>(RF.TFI));

            // Referenz
            if (Alternative == 0)
                xkredit = kdoc.SimKredite(zeff, years, Alternative);
            else
                xkredit = kdoc.SimKredite(zeff, years, (Kreditinventar)kdoc.doc["RatNav.Kreditspiegel"], Alternative);

            if (xkredit == null)
                return new RatNavEffectKredite[0];

            zeff.Create(xkredit);

            return new RatNavEffectKredite[] { zeff };
        }

        /// <summary>
        /// Relies on CreateComponent having filled kredite up to ini.Alternative.
        /// </summary>
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            foreach (Effect eff in kredite[ini.Alternative])
                ini.AddEffect(eff);
        }

        /// <summary>
        /// Uses the same interval weighting as CreateABS, for credits whose first phase is
        /// PhaseMezzanine. Each effect also takes the nominal, the debt share, the interest rate
        /// and the cash coupon.
        /// </summary>
        public IEnumerable<EffectMezzanine> CreateMezzanine(Kreditinventar ki, ZinsParam zp, IThreadedFaktoreninventar rf, int alternative)
        {
            List<EffectMezzanine> ekrap = new List<EffectMezzanine>();
            Mix mix = MMix.FromIndex(alternative);
            double[] param = new double[zp.Bilanzintervalle.Length];
            foreach (BaseKredit k in ki.NichtDispoKredite.kredite)
            {
                if (k.Phasen[0] is PhaseMezzanine && k.IsInMix(mix))
                {
                    PhaseMezzanine pm = (PhaseMezzanine)k.Phasen[0];

                    int nStart = int.MaxValue;
                    int nEnd = int.MaxValue;
                    // As in CreateABS, a start before the planning period shows a message and
                    // skips the credit.
                    if (DateTime.Compare(k.anfang, zp.Bilanzintervalle[0].anfang) < 0)
                    {
                        MessageBox.Show(string.Format(_CentralServices.Translator(Evdavik.Central.Instance)["VC.MezzanineIgnoriertAnfangsdatumVorPlanungszeitraum"], k.bezeichnung));
                        continue;
                    }

                    for (int i = 0; i < zp.Bilanzintervalle.Length; i++)
                    {
                        if (zp.Bilanzintervalle[i].Contains(k.anfang))
                            nStart = i;
                        if (zp.Bilanzintervalle[i].Contains(k.Kreditphasen.ende))
                            nEnd = i;
                        if (i < nStart || i > nEnd)
                            param[i] = 0.0;
                        else if (i == nStart || i == nEnd)
                        {
                            Interval iStart = zp.Bilanzintervalle[i].Intersect(k.Kreditphasen.Laufzeit);
                            param[i] = iStart.LengthInYears;
                        }
                        else
                            param[i] = 1.0;
                    }
                    ekrap.Add(new EffectMezzanine(k.waehrung, rf, k.nominal, param, pm.fremdkapitalanteil, pm.Zinssatz, pm.CashCoupon, nStart, nEnd));
                }
            }
            return ekrap;
        }
    }
}
