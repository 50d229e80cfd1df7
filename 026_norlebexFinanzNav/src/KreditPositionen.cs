/*
 * Supplies credit-derived balance-sheet values to the template: short- and long-term bank
 * liabilities, the liquidity gap, bank liabilities and non-dispo interest expense. DoSetDocument
 * stores the document and a KreditDoc in static fields that every property delegate reads, so it
 * must run before any of them is evaluated. Liquiditaetsluecke combines the dispo credit lines
 * with MaxKontokorrent, which picks a current-account limit from the rating tier.
 */
using static Evdavik.Central;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Services;
using norlebex.Divers;
using norlebex.KreditSpiegel;
// using norlebex.uprofil.data;
using teldarel.data;
using System;
using System.Linq;

namespace norlebex.FinanzNav
{
    public static class KreditPositionen
    {
        /// <summary>
        /// Static and shared by all evaluations; a new document replaces what every later property
        /// call sees.
        /// </summary>
        static IDocument m_doc;
        static KreditDoc m_kdoc;

        internal static void DoSetDocument(IDocument doc)
        {
            m_doc = doc;
            m_kdoc = new KreditDoc(doc);
        }

        public static void InitializeTemplate(Func<string, bool> keyword, ITemplateModifierSet tms)
        {
            // Registers five template overwrites under the keyword filter, each lambda building a
            // fresh template when invoked. The VerbindlichkeitenBanken function receives the
            // document only if DoSetDocument ran before that template is built.
            tms.Add(keyword,
                new TemplateOverwrite(() => new PropertyDelegateTemplate("LangfristigeBankverbindlichkeiten", LangfristigeBankverbindlichkeiten)),
                new TemplateOverwrite(() => new PropertyDelegateTemplate("KurzfristigeBankverbindlichkeiten", KurzfristigeBankverbindlichkeiten)),
                new TemplateOverwrite(() => new PropertyDelegateTemplate("Liquiditaetsluecke", Liquiditaetsluecke)),
                new TemplateOverwrite(() => { VerbindlichkeitenBankenFunction vb = new VerbindlichkeitenBankenFunction(); if (m_doc != null) vb.SetDocument(m_doc); return new PropertyInitializedFunctionTemplate("VerbindlichkeitenBanken", vb); }),
                new TemplateOverwrite(() => new PropertyDelegateTemplate("ZinsaufwendungenNonDispo", ZinsaufwendungenNonDispo)));
        }

        /// <summary>
        /// Sums the EUR residual debt at the Stichtag of credits whose remaining term is at most
        /// one year. The span t.AddYears(1) minus t is 365 or 366 days depending on a leap day.
        /// </summary>
        static double KurzfristigeBankverbindlichkeiten(PropertyProvider py)
        {
            // ZinsParam is rebuilt from the current KreditDoc on every evaluation.
            ZinsParam zp = new ZinsParam(m_kdoc.faktoreninventar, m_kdoc.Planungen);
            Kreditinventar kinv = m_kdoc.kreditinventar;
            DateTime t = ((Jahresabschluss)py).Stichtag;
            double val = 0.0;

            foreach (BaseKredit k in kinv.KrediteMitRestlaufzeitLessEqual(t, t.AddYears(1).Subtract(t)).kredite)
                val += k.Kreditphasen.RestschuldEUR(t, zp);

            return val;
        }

        /// <summary>
        /// Counterpart for remaining terms longer than the same one-year span.
        /// </summary>
        static double LangfristigeBankverbindlichkeiten(PropertyProvider py)
        {
            ZinsParam zp = new ZinsParam(m_kdoc.faktoreninventar, m_kdoc.Planungen);
            Kreditinventar kinv = m_kdoc.kreditinventar;
            DateTime t = ((Jahresabschluss)py).Stichtag;
            double val = 0.0;

            foreach (BaseKredit k in kinv.KrediteMitRestlaufzeitGreaterThan(t, t.AddYears(1).Subtract(t)).kredite)
                val += k.Kreditphasen.RestschuldEUR(t, zp);

            return val;
        }

        /// <summary>
        /// Adds the EUR nominal of dispo lines starting on or before the period end date. It
        /// returns the bank liabilities above MaxKontokorrent, floored at zero: liabilities 500
        /// against a limit of 300 give 200, and liabilities of 250 give 0.
        /// </summary>
        static double Liquiditaetsluecke(PropertyProvider py)
        {
            double nominal = 0.0;

            foreach (BaseKredit kRahmen in m_kdoc.kreditinventar.DispoKredite.kredite)
            {
                if (DateTime.Compare(kRahmen.anfang, ((Jahresabschluss)py).enddate) <= 0)
                    nominal += m_kdoc.faktoreninventar.ConvertToEUR(kRahmen.nominal, 0, kRahmen.waehrung);
            }

            return Math.Max(py["verbindlichkeitenBanken"] - MaxKontokorrent(nominal, py), 0.0);
        }

        /// <summary>
        /// Picks the current-account limit by rating tier. The top tier gets the larger of k_dispo
        /// and the formula ceiling minus long- and short-term bank liabilities, never below 0. The
        /// middle tier, limits included, gets k_dispo, and below the lower limit the result is 0.
        /// </summary>
        static double MaxKontokorrent(double nominal, PropertyProvider py)
        {
            if (py == null)
                throw new ArgumentNullException("j");

            DispoParameter dispoParam = m_kdoc.Dispoparameter;
            double k_dispo = nominal + dispoParam.UntererKreditrahmen;

            double limit1, limit2, schuldnerBoni;

            double boni = dispoParam.RatingValue((Jahresabschluss)py);

            // When larger ratings are not the better ones, limits and rating are negated so the
            // comparisons below still treat greater as better. Example: limits 4 and 8 with rating
            // 3 gives -3 > -4, the top tier; rating 9 gives -9 < -8, a limit of 0.
            if (m_kdoc.Dispoparameter.Param.GrossesRatingIsAAA)
            {
                limit1 = dispoParam.RatingObergrenze;
                limit2 = dispoParam.RatingUntergrenze;
            }
            else
            {
                limit1 = -dispoParam.RatingObergrenze;
                limit2 = -dispoParam.RatingUntergrenze;
                boni = -boni;
            }

            //AAA - BBB+
            if (boni > limit1)
            {
                double dispoG = dispoParam.FormelObergrenze.Formula(py);

                double langverb = py["langfristigeBankverbindlichkeiten"];
                double kurzverb = py["kurzfristigeBankverbindlichkeiten"];

                double k = dispoG - langverb - kurzverb;
                return Math.Max(Math.Max(0.0, k), k_dispo);
            }
            //BBB--
            else if (boni < limit2)
                return 0.0;
            //BBB
            else
                return k_dispo;
        }

        /// <summary>
        /// Sums the EUR interest expense of all non-dispo credits over a one-year interval whose
        /// start ZinsParam derives from the Stichtag.
        /// </summary>
        static double ZinsaufwendungenNonDispo(PropertyProvider py)
        {
            ZinsParam zp = new ZinsParam(m_kdoc.faktoreninventar, m_kdoc.Planungen);
            Kreditinventar kinv = m_kdoc.kreditinventar;

            Interval z1 = new Interval(ZinsParam.EndDatumToAnfangsDatum(((Jahresabschluss)py).Stichtag), 1, 0, 0, false);

            double val = 0.0;

            foreach (BaseKredit k in kinv.NichtDispoKredite.kredite)
                val += k.Kreditphasen.ZinsaufwandEUR(z1, zp);

            return val;
        }
    }
}
