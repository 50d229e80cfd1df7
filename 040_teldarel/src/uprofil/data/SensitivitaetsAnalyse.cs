/*
 * Computes how EBIT, result before tax and return on sales respond to small shocks. A copy of the
 * given statement is taken once as a snapshot. Each shock works on a fresh copy of that snapshot:
 * the optional interest modification is applied, then the shock, then the optional normal
 * modification, and the target value is read. Each result is the relative change against the
 * snapshot's own value. Values are ordered to match Labels: five growth factors, interest, then
 * one entry per non-empty currency. Stimulant drops any target whose base value is not positive.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using teldarel.data;
using norlebex.Jitter;
using Evdavik.Aggr;
using Evdavik.Properties;
using Evdavik;
using Services = Evdavik.Services;

namespace teldarel.uprofil.data
{
    public class SensitivitaetsAnalyse : ISensitivities
    {
        /// <summary>
        /// Never changed after construction. Every calculation derives a further alternative from
        /// it, so shocks cannot affect one another through the statement.
        /// </summary>
        protected readonly Jahresabschluss m_snapshot;
        protected readonly PlanParameter m_pp;
        /// <summary>
        /// Growth state shared by all factor shocks. Sensitivitaet resets it each time before
        /// setting its own factor.
        /// </summary>
        protected readonly KorrelatedGrowth m_kg;
        protected readonly IPeriodModification m_zins;
        protected readonly IPeriodModification m_norm;
        /// <summary>
        /// Shared by every Apply of m_zins and m_norm. The interest shock is the one case that uses
        /// a context of its own.
        /// </summary>
        protected readonly ModificationContext m_context;

        public SensitivitaetsAnalyse(Jahresabschluss p, PlanParameter pp, IPeriodModification zins, IPeriodModification normal)
        {
            m_snapshot = new JAAlternativeManager(p, null).Alternative;
            m_zins = zins;
            m_norm = normal;
            m_pp = pp;
            m_kg = KorrelatedGrowth.Create(pp);
            m_context = new ModificationContext();
        }
        /// <summary>
        /// Six fixed labels plus one per non-empty currency. The Sensitivity methods add currency
        /// values under the same two checks, so label and value counts stay equal.
        /// </summary>
        public string[] Labels
        {
            get
            {
                ILocalizeString localizeString = Services._CentralServices.Translator(Central.Instance);
                List<string> r = new List<string>
                    {
                        localizeString["Sens.Menge"], 
                        localizeString["Sens.Preis"], 
                        localizeString["Sens.Material"], 
                        localizeString["Sens.Personal"], 
                        localizeString["Sens.Sonst"],
                        localizeString["Sens.Zins"]
                    };
                if (!m_pp.Waehrung1Empty())
                    r.Add(m_pp.waehrung1);

                if (!m_pp.Waehrung2Empty())
                    r.Add(m_pp.waehrung2);
                    
                return r.ToArray();
            }
        }

        /// <summary>
        /// Order is EBIT, result before tax, then return on sales. Null entries are removed, so the
        /// array holds between zero and three items.
        /// </summary>
        public Sensitivity[] Stimulant
        {
            get
            {
                return new[]
                    {
                        SensitivitaetEBIT()
                        ,SensitivitaetGvSt()
                        ,SensitivitaetUmsatzrendite()
                    }
                    .Where(x => x != null)
                    .ToArray();
            }
        }


        private double Sensitivitaet(IDType<Fluct> faktor, IPropertyAccessor<double> result)
        {
            return Sensitivitaet(StringID<Fluct>.Create(faktor), result);
        }
        /// <summary>
        /// Sets one factor to 1.01, a 1 percent rise. The interest modification runs before growth
        /// and the normal modification after it, so the latter sees the grown values.
        /// </summary>
        private double Sensitivitaet(StringID<Fluct> faktor, IPropertyAccessor<double> result)
        {
            Jahresabschluss alternative = new JAAlternativeManager(m_snapshot, null).Alternative;

            if (m_zins != null)
                m_zins.Apply(alternative, m_context);

            // Clears factors left from the previous call so only this factor deviates.
            m_kg.Reset();
            m_kg.SetFaktor(faktor, 1.01);
            m_kg.Grow(alternative);

            if (m_norm != null)
                m_norm.Apply(alternative, m_context);

            return alternative[result];
        }
        /// <summary>
        /// Adds 1 percent of the given currency balance to aoaufwendungen, for example a balance of
        /// 50000 adds 500. The normal modification then recalculates the result.
        /// </summary>
        private double SensitivitaetFremdwaehrung(double ao, IPropertyAccessor<double> result)
        {
            Jahresabschluss alternative = new JAAlternativeManager(m_snapshot, null).Alternative;

            if (m_zins != null)
                m_zins.Apply(alternative, m_context);

            PropertyValueTemplate pt = alternative.Template.GetTemplate("aoaufwendungen");
            // If the template has no writeable aoaufwendungen, no shock is applied and only the
            // modifications affect the result.
            if (pt != null && pt.Writeable == true)
            {
                IPropertyAccessor<double> pa = pt.GetAccessor<double>();
                pa[alternative] = pa[alternative] + ao* 0.01;
            }


            if (m_norm != null)
                m_norm.Apply(alternative, m_context);

            return result[alternative];
        }
        private double SensitivitaetZins(IPropertyAccessor<double> result)
        {
            Jahresabschluss alternative = new JAAlternativeManager(m_snapshot, null).Alternative;
            // The interest shock goes through a context of its own rather than the copy, so the
            // raised rate never reaches m_context or any later Apply that reads it.
            ModificationContext zinsContext = new ModificationContext();
            // Absolute rise of one point, for example a rate of 0.05 becomes 0.06. The interest
            // modification m_zins is not applied in this path.
            zinsContext["ImpliziterZinssatz"] = alternative["ImpliziterZinssatz"] + 0.01;

            if (m_norm != null)
                m_norm.Apply(alternative, zinsContext);

            return result[alternative];
        }
        /// <summary>
        /// The interest and currency entries are fixed at 0, which keeps this array the same length
        /// as Labels.
        /// </summary>
        public Sensitivity SensitivitaetEBIT()
        {
            IPropertyAccessor<double> p = m_snapshot.Template.AccessorOf<double>("EBIT");
            double baseValue = p[m_snapshot];

            // Non-positive bases yield null instead of a ratio. Example: base 200 and shocked 206
            // give 206 / 200 − 1 = 0.03.
            if (baseValue <= 0)
                return null;

            List<double> values = new List<double>
                    {
                        Sensitivitaet(Schwankung.menge, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.preis, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.material, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.personal, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.sonstiges, p) / baseValue - 1
                        , 0
                    };

            // Fremdwährung
            if (!m_pp.Waehrung1Empty())
                values.Add(0);

            if (!m_pp.Waehrung2Empty())
                values.Add(0);

            return new Sensitivity(CulturePositionLabel.GetLabel("EBIT"), values.ToArray());
        }
        /// <summary>
        /// Unlike EBIT, this result also receives the interest shock and one currency shock per
        /// configured currency.
        /// </summary>
        public Sensitivity SensitivitaetGvSt()
        {
            IPropertyAccessor<double> p = m_snapshot.Template.AccessorOf<double>("ErgebnisVorSteuer");
            double baseValue = p[m_snapshot];

            if (baseValue <= 0)
                return null;

            List<double> values = new List<double>
                    {
                        Sensitivitaet(Schwankung.menge, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.preis, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.material, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.personal, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.sonstiges, p) / baseValue - 1
                        , SensitivitaetZins(p) / baseValue - 1
                    };

            // Fremdwährung
            if (!m_pp.Waehrung1Empty())
                values.Add(SensitivitaetFremdwaehrung(m_pp.Saldo1.wert, p) / baseValue - 1);

            if (!m_pp.Waehrung2Empty())
                values.Add(SensitivitaetFremdwaehrung(m_pp.Saldo2.wert, p) / baseValue - 1);
                
            return new Sensitivity(CulturePositionLabel.GetLabel("ErgebnisVorSteuer"), values.ToArray());
        }
        public Sensitivity SensitivitaetUmsatzrendite()
        {
            IPropertyAccessor<double> p = m_snapshot.Template.AccessorOf<double>("Umsatzrendite");
            double baseValue = p[m_snapshot];

            // NaN needs its own test because NaN <= 0 is false, and a NaN base would otherwise
            // turn every ratio into NaN.
            if (baseValue <= 0 || Double.IsNaN(baseValue))
                return null;

            List<double> values = new List<double>
                    {
                        Sensitivitaet(Schwankung.menge, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.preis, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.material, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.personal, p) / baseValue - 1,
                        Sensitivitaet(Schwankung.sonstiges, p) / baseValue - 1
                        , SensitivitaetZins(p) / baseValue - 1
                    };

            // Fremdwährung
            if (!m_pp.Waehrung1Empty())
                values.Add(SensitivitaetFremdwaehrung(m_pp.Saldo1.wert, p) / baseValue - 1);

            if (!m_pp.Waehrung2Empty())
                values.Add(SensitivitaetFremdwaehrung(m_pp.Saldo2.wert, p) / baseValue - 1);
                
            return new Sensitivity(CulturePositionLabel.GetLabel("Umsatzrendite"), values.ToArray());
        }
    }
}
