/*
 * Values a company with the multiplier approach. The constructor puts the last actual-year
 * statement first, followed by the plan expectation values for the given mix, so index 0 is the
 * actual year and index k is plan year k. Unternehmenswert passes this array to the multiplier
 * settings of the parameters, and DetailLines shows only that result. PEFinanzierungStatisch turns
 * the EBIT of the chosen year into the share of value that debt can finance.
 */
using System;
using System.Linq;
using System.Collections.Generic;

using teldarel.data;
using Evdavik;
using Evdavik.Services;
using Evdavik.Formatting;

namespace norlebex.UWert
{
    public class UWMultiplikatorStatisch : UnternehmenswertMethode
    {
        protected UWDocument m_doc;

        Evdavik.Properties.PropertyProvider m_istjahr;
        Evdavik.Properties.PropertyProvider[] m_planungen;
        int m_mix;

        public UWMultiplikatorStatisch(UWDocument doc, int mix)
        {
            this.m_doc = doc;
            m_istjahr = doc.Jahresabschluesse.letzter();
            m_mix=mix;
            m_planungen = m_doc.CreatePlanErwartungswerte(m_mix).ToArray();
            // Putting the actual year in front moves each plan year up one index, so Mult.Year = 0
            // reads the last actual statement.
            m_planungen = new Evdavik.Properties.PropertyProvider[] { m_istjahr }.Concat(m_planungen).ToArray();
        }

        protected MultiplikatorAnsatz Mult { get { return m_doc.UWParameter.Multiplikator; } }

        public override IEnumerable<UWLine> DetailLines()
        {
            List<UWLine> l = new List<UWLine>();
            var ly= m_doc.UWParameter.Multiplikator;

            l.Add(new UWLine(Central.Instance.Translator()["VC.UnternehmenswertNachMultiplikatoransatz"], Unternehmenswert()) { style = "result" });
            return l;
        }

        public override string Label()
        {
            return "Multiplikator";
        }

        #region Finanzierung


        //Finanzierung statisch
        public double PEFinanzierungStatisch(ref string ErrMesg)
        {
            // Both guards stop a zero divisor in the EBIT term below and give NaN with a message.
            if (Mult.ZDGMax == 0)
            {
                ErrMesg = "Zinsdeckungsgrad Maximum = 0";
                return double.NaN;
            }
            else if (m_doc.UWParameter.fremdkapitalzins == 0)
            {
                ErrMesg = "Fremdkapitalzins = 0";
                return double.NaN;
            }

            double faktor;
            double W = Unternehmenswert();
            //Kreditfinanzierungsspielraum
            if (m_planungen[Mult.Year]["EBIT"] > 0)
                faktor = Math.Max(0.0, ((m_planungen[Mult.Year]["EBIT"] / (Mult.ZDGMax * m_doc.UWParameter.fremdkapitalzins) - m_planungen[Mult.Year]["Nettobankverbindlichkeiten"]) / W));
            else faktor = 0.0;

            // The sign of W is checked only after the factor is computed; a negative value gives
            // NaN and a message.
            if (W < 0)
            {
                ErrMesg = "Keine Finanzierung möglich!\r\nDer Wert ist negativ!";
                return double.NaN;
            }
            return faktor * W;
        }
        #endregion




        public double PERatingStatisch(UnternehmenswertParameter uw)
        {
            // the default probability of the year's financial rating (the options' factor and power)
            return RatingPod.R15_To_P((float)m_planungen[Mult.Year]["Finanzrating"]);
        }

        public override double Unternehmenswert()
        {
            return (double)this.m_doc.UWParameter.Multiplikator.UWMultiplikator(m_planungen);

        }
    }
}
