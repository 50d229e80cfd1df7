/*
 * Rates one Jahresabschluss together with its chain of Vorjahr predecessors. Finanzkennzahlen
 * resolves each RatingKennzahl member by name, case-insensitively, to a method of this class, or
 * else reads it straight from the current Jahresabschluss. Every private figure method averages at
 * least one value over years through Mittelwert and the GewichteFinanzrating year weights. Rating
 * passes these figures, the weights' Smooth flag, the EKQAnstieg and GKRAnstieg changes and
 * Korrekturen to Finanzen.Rating. The static helpers turn a figure into a traffic-light class, or
 * into a trend angle against the previous year's figure.
 */
using System;

using Evdavik.Numerics;
using Evdavik.Render;
using System.Xml.Serialization;
using System.Reflection;

namespace teldarel.data
{
    public class MehrjahresFinanzrating : IFinanzrating
    {
        private readonly Jahresabschluss m_j;

        public Jahresabschluss J
        {
            get { return m_j; }
        }

        private readonly GewichteFinanzrating m_gewichte;

        private readonly RatingKennzahlen rconstants;

        /// <summary>
        /// Per-figure grade corrections, parallel to the figures; Rating cuts the array to the
        /// figure count.
        /// </summary>
        [XmlIgnore]
        public double[] Korrekturen { get; set; } = new double[8];

        public MehrjahresFinanzrating(GewichteFinanzrating g, Jahresabschluss j, RatingKennzahlen kennzahlen)
        {
            this.m_gewichte = g;
            this.m_j = j;
            this.rconstants = kennzahlen;
        }

        public RatingKennzahlen RatingKennzahlen()
        {
            return rconstants;
        }
        public string BaseYear()
        {
            return m_j.bezeichnung;
        }

        string IFinanzrating.Bezeichnung()
        {
            return m_j.bezeichnung;
        }

        public bool BereinigungIMM()
        {
            return m_j.JAManager.param.get_ItemObject<bool>("BereinigungIMM");
        }

        #region dynamischerVerschuldungsgrad
        /// <summary>
        /// Negative averaged cashflow gives +Infinity. Debt is this year's fremdkapital minus
        /// liquideMittel. Only when the template has wertpapiereUV are those subtracted too, along
        /// with VerbindlichkeitenGegenGesellschafter if it is defined, and a non-positive debt is
        /// then turned into 0. Without wertpapiereUV, a negative debt yields a negative ratio.
        /// </summary>
        private double dynamischerVerschuldungsgrad_a()
        {
            var j = m_j;
            double cashflow = Mittelwert("cashflow");
            if (cashflow < 0)
            {
                return double.PositiveInfinity;
            }
            double verb = j.get_Item("fremdkapital") - j.get_Item("liquideMittel");
            if (j.Template.GetTemplate("wertpapiereUV") == null)
            {
                return verb / cashflow;
            }

            verb -= j.get_Item("wertpapiereUV");
            if (j.Template.GetTemplate("VerbindlichkeitenGegenGesellschafter") != null)
            {
                verb -= j.get_Item("VerbindlichkeitenGegenGesellschafter");
            }

            if ( verb <= 0 )
            {
                return 0;
            }
            return verb / cashflow;
        }

        /// <summary>
        /// Same steps as dynamischerVerschuldungsgrad_a, starting from
        /// VerbindlichkeitenBankenGesamt instead of fremdkapital.
        /// </summary>
        private double dynamischerVerschuldungsgrad_b()
        {
            var j = m_j;
            double cashflow = Mittelwert("cashflow");
            if (cashflow < 0)
            {
                return double.PositiveInfinity;
            }
            double verb = j.get_Item("VerbindlichkeitenBankenGesamt") - j.get_Item("liquideMittel");
            if (j.Template.GetTemplate("wertpapiereUV") == null)
            {
                return verb / cashflow;
            }
            verb -= j.get_Item("wertpapiereUV");
            if (j.Template.GetTemplate("VerbindlichkeitenGegenGesellschafter") != null)
            {
                verb -= j.get_Item("VerbindlichkeitenGegenGesellschafter");
            }

            if (verb <= 0)
            {
                return 0;
            }
            return verb / cashflow;
        }
        #endregion
        private double EBITMarge()
        {
            return Mittelwert("EBIT") / Mittelwert("umsatz");
        }

        public double[] Finanzkennzahlen()
        {
            // The result is parallel to rconstants.kennzahlen, as Finanzen.Rating expects.
            double[] v = new double[rconstants.kennzahlen.Length];
            for (int i = 0; i < v.Length; ++i)
            {
                try
                {
                    // IgnoreCase and NonPublic let the member strings reach the private figure
                    // methods.
                    var mm = this.GetType().GetMethod(
                        rconstants.kennzahlen[i].member,
                        BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.IgnoreCase
                    );
                    if (mm == null)
                    {
                        // No such method exists, so the member is read as a plain item of this
                        // year's Jahresabschluss.
                        v[i] = m_j.get_Item(rconstants.kennzahlen[i].member);
                        continue;
                    }
                    if (mm.ReturnType == typeof(double))
                    {
                        v[i] = (double)mm.Invoke(this, null);
                    }
                    else
                    {
                        // A same-named method with another return type gives NaN.
                        v[i] = double.NaN;
                    }
                }
                catch (Exception e)
                {
                    v[i] = double.NaN;
                    // Every failure is rethrown naming the member, so the caller never gets a
                    // partial array.
                    throw new System.InvalidOperationException(
                        string.Format(
                            "Finanzkennzahlen, Variable {0} nicht gefunden",
                            rconstants.kennzahlen[i].member
                        ),
                        e
                    );
                }
            }
            return v;
        }
        
        #region GKR_ROCE
        /// <summary>
        /// A non-positive capital base gives -Infinity for negative EBIT and +Infinity otherwise,
        /// instead of dividing.
        /// </summary>
        private double GKR_ROCE()
        {
            double ce = Mittelwert("betriebsnotwendigesVermoegenCE");
            double ebit = Mittelwert("EBIT");
            if ( ce <= 0 )
            {
                if (ebit < 0)
                {
                    return double.NegativeInfinity;
                }
                return double.PositiveInfinity;
            }
            return ebit / ce;
        }
        #endregion

        private double KapitalrueckflussquoteBereinigt()
        {
            // EBITDA is averaged over years, while BilanzSummeBereinigt is this year's value only.
            return Mittelwert("EBITDA") / m_j.get_Item("BilanzSummeBereinigt");
        }

        /// <summary>
        /// Walks back through Vorjahr, stopping after IncludeYears years or at the oldest year, and
        /// adds value × Jahr[i] for each year with positive weight and a non-NaN value. The total
        /// is divided by m_gewichte.sum(i), where i counts every visited year, including skipped
        /// ones. Example: Jahr {2, 1} with values 10 and 4 gives 24 / sum(2). Returns NaN when no
        /// year contributed.
        /// </summary>
        private double Mittelwert(string member)
        { 
            int anzahl = m_gewichte.IncludeYears();
            double result = 0;
            int i = 0;
            int c = 0;
            var j = m_j;
            do
            {
                if (m_gewichte.Jahr[i] > 0)
                {
                    double x = j.get_Item(member);
                    if ( ! double.IsNaN ( x ))
                    {
                        result += x * m_gewichte.Jahr[i];
                        c++;
                    }
                }
                j = j.Vorjahr;
                ++i;
            }
            while (i != anzahl && j != null);
            if (c > 0)
            {
                return result / m_gewichte.sum(i);
            }
            return double.NaN;
        }

        /// <summary>
        /// zu r.rating wird r.rating+1 zurückgegeben
        /// </summary>
        public double Rating()
        {
            // Copies the first figure-count entries into a new array; Array.Copy throws if
            // Korrekturen is shorter than that count.
            double[] korrekturen = new double[rconstants.kennzahlen.Length];
            Array.Copy(Korrekturen, korrekturen, rconstants.kennzahlen.Length);

            // The copy replaces Korrekturen, so callers holding the old array no longer affect the
            // rating.
            Korrekturen = korrekturen;
            return Finanzen.Rating(
                         Finanzkennzahlen(),
                         rconstants,
                         m_gewichte.Smooth, new DeltaParam(
                            m_j.get_Item("EKQAnstieg"),
                            m_j.get_Item("GKRAnstieg")
                        ), 
                        Korrekturen
                        );
        }

        public DateTime stichtag()
        {
            return m_j.enddate;
        }

        private double Verbindlichkeitenrueckflussquote()
        {
            double verb = m_j.get_Item("fremdkapital");
            if (verb <= 0)
            {
                // A non-positive fremdkapital becomes 0.01, so the ratio keeps the cashflow's sign
                // and avoids division by zero.
                verb = .01;
            }
            return Mittelwert("TotalCashflow") / verb;
        }

        public IFinanzrating Vorjahr()
        {
            if (m_j.Vorjahr == null)
            {
                return null;
            }
            // The predecessor shares the weights and figure definitions but starts with default
            // Korrekturen.
            return new MehrjahresFinanzrating(m_gewichte, m_j.Vorjahr, rconstants);
        }

        private double Zinsdeckungsquote()
        {
            // Uses zinsundaehnlaufwendungen when the template defines it and zinsaufwendungen
            // otherwise; both are averaged over years, like EBIT.
            if ( m_j.Template.GetTemplate("zinsundaehnlaufwendungen") == null )
            {
                return Mittelwert("EBIT") / Mittelwert("zinsaufwendungen");
            }
            return Mittelwert("EBIT") / Mittelwert("zinsundaehnlaufwendungen");
        }

        /// <summary>
        /// NaN and infinite values are Unknown. When redyellow &lt; yellowgreen, higher is better:
        /// thresholds 1 and 2 give Red below 1, Yellow below 2 and Green from 2 upward. Otherwise
        /// lower is better: thresholds 2 and 1 give Green below 1, Yellow below 2 and Red from 2
        /// upward. Equal thresholds leave no Yellow band.
        /// </summary>
        public static AmpelLight Classify(double value, double redyellow, double yellowgreen)
        {
            if (value.IsNaNOrInfinity())
            {
                return AmpelLight.Unknown;
            }

            if ( redyellow < yellowgreen )
            { 
                if (value < redyellow)
                {
                    return AmpelLight.Red;
                }
                if (value < yellowgreen)
                {
                    return AmpelLight.Yellow;
                }
                return AmpelLight.Green;
            }
            if ( value < yellowgreen )
            {
                return AmpelLight.Green;
            }
            if ( value < redyellow )
            {
                return AmpelLight.Yellow;
            }
            return AmpelLight.Red;
        }


        public static AmpelLight Ampel(RatingBewertung rb)
        {
            return Classify(rb.Value, rb.Kennzahl.redyellow, rb.Kennzahl.yellowgreen);
        }

        /// <summary>
        /// Returns an angle from -90 to 90 for the relative change v = (Value − VorjahresValue) /
        /// |VorjahresValue|, or NaN if either value is NaN or infinite.
        /// </summary>
        public static float Pfeil ( RatingBewertung rb )
        {
            if (rb.Value.IsNaNOrInfinity() || rb.VorjahresValue.IsNaNOrInfinity())
            {
                return float.NaN;
            }
            double v = (rb.Value - rb.VorjahresValue) / Math.Abs(rb.VorjahresValue);
            // With aufsteigend false, v below steepdown gives 90 and v above steepup gives -90.
            // Example: steepdown -0.1, steepup 0.1 and v 0 give 90 − 0.1·180/0.2 = 0.
            if (!rb.Kennzahl.aufsteigend)
            {
                if (v < rb.Kennzahl.steepdown)
                {
                    return 90;
                }
                else if (v > rb.Kennzahl.steepup)
                {
                    return -90;
                }
                else
                {
                    return (float)(90 - (v - rb.Kennzahl.steepdown) * 180 / (rb.Kennzahl.steepup - rb.Kennzahl.steepdown));
                }
            }
            else if (v > rb.Kennzahl.steepdown)
            {
                // With aufsteigend true, steepdown is the upper bound and steepup the lower.
                // Example: steepdown 0.1, steepup -0.1 and v 0.05 give -90 + 0.15·180/0.2 = 45.
                return 90;
            }
            else if (v < rb.Kennzahl.steepup)
            {
                return -90;
            }
            else
            {
                return (float)(-90 + (v - rb.Kennzahl.steepup) * 180 / (rb.Kennzahl.steepdown - rb.Kennzahl.steepup));
            }
        }

        public RatingBewertung[] Bewertungen() => Bewertungen(this);

        /// <summary>
        /// Classes of any rating's figures, also of a rating with none of its own (a run's means).
        /// </summary>
        public static RatingBewertung[] Bewertungen(IFinanzrating f)
        {
            var rconstants = f.RatingKennzahlen();
            var r = new RatingBewertung[rconstants.kennzahlen.Length];
            double[] z = f.Finanzkennzahlen();
            var prev = f.Vorjahr();
            double[] vz;
            if (prev == null)
            {
                // Without a predecessor, every previous-year figure is NaN.
                vz = new double[z.Length];
                for (int i = 0; i < z.Length; ++i)
                {
                    vz[i] = double.NaN;
                }
            }
            else
            {
                vz = prev.Finanzkennzahlen();
            }

            for (int i = 0; i < r.Length; ++i)
            {
                // Smooth is taken from the rating's own weights, the same used for Rating().
                r [i] = new RatingBewertung(rconstants.kennzahlen [i], z [i], ((f as MehrjahresFinanzrating)?.m_gewichte ?? GewichteFinanzrating.CurrentInstance).Smooth, vz [i]);
            }
            return r;
        }
    }
}
