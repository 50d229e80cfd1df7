using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using teldarel.data;
using teldarel.MJPlanung;
// using teldarel.Summary;
using Evdavik.Aggr;

namespace teldarel.rating
{
    /// <summary>
    /// Daten für die Aggregation des Gesamt-Ratings.
    /// </summary>
    public abstract class BaseRatingData
    {
        protected BaseGesamtRating m_bgr;
        protected RDoc m_doc;

        /// <summary>
        /// Finanzrating wird hier gerechnet...
        /// </summary>
        public abstract MehrjahresFinanzrating Finanzrating();

        /// <summary>
        /// POD
        /// </summary>
        /// <returns>POD</returns>
        public abstract float PoD();

        /// <summary>
        /// Bezugsjahr für die Berechnung des Gesamt-Ratings, also #0
        /// </summary>
        public abstract Jahresabschluss ReferenceYear();

        /// <summary>
        /// Folgejahr #1
        /// </summary>
        public abstract Jahresabschluss NextYear();

        /// <summary>
        /// Alle Risiken des Objektes, kann null oder ein Array[0] sein
        /// </summary>
        public abstract Risiko[] risiken();

        /// <summary>
        /// Weights applied to success potential, bank relationship, financial ratios and industry
        /// when the future potential is combined.
        /// </summary>
        public abstract Zukunftspotential ZukunftspotentialGewicht();

        /// <summary>
        /// Bankbeziehung (summe der abgefragten Variablen, gewichtet?)
        /// </summary>
        public abstract float bankbeziehung { get; }

        /// <summary>
        /// Branchenfragen ohne besondere Klassifizierung
        /// </summary>
        public abstract float branchen { get; }

        /// <summary>
        /// Erfolgspotential (summe der abgefragten Variablen, gewichtet?)
        /// </summary>
        public abstract float erfolgspotentiale { get; }

        /// <summary>
        /// Risiko-Rating durchzuführen???
        /// </summary>
        public abstract bool MitRisiken { get; }

        /// <summary>
        /// Risiko15
        /// </summary>
        public abstract float Risiko15 { get; }

        /// <summary>
        /// Tuning
        /// </summary>
        public abstract RatingTuning Tuning { get; }

        /// <summary>
        /// The rating logic and the document are stored here, and every delegating member below
        /// depends on them.
        /// </summary>
        public BaseRatingData(BaseGesamtRating bgr, RDoc doc)
        {
            m_bgr = bgr;
            m_doc = doc;
        }

        /// <summary>
        /// Funktion zur Umrechnung von P zu R'15
        /// </summary>
        /// <param name="value">P</param>
        /// <returns>(P / Rfaktor)^(1 / Rpotenz), begrenzt auf 1 bis 5</returns>
        public static float P_To_R15(float value)
        {
            // NaN is passed through unchanged so that callers can recognise an undetermined value.
            if (float.IsNaN(value)) return value;
            IRisikoOptions opt = RisikoOptions;
            // Inverse of R15_To_P, clamped to 1..5. With rfaktor 0.0004258 (0.04258 %) and rpotenz
            // 3.693, P 0.0004258 gives 1, and larger P values give proportionally higher grades up to 5.
            return (float)Math.Min(5, Math.Max(1, Math.Pow(value / opt.rfaktor, 1 / opt.rpotenz)));
        }

        /// <summary>
        /// Debugoutput
        /// </summary>
        public string PoDText()
        {
            return m_bgr.PoDText(this);
        }

        /// <summary>
        /// Funktion RAZ(R15)
        /// </summary>
        /// <param name="value">R15</param>
        /// <example>RAZ_HzB2005 = (0.04258*Pow(riskv.p,3.693));</example>
        /// <returns>Rfaktor(0.04258) * (R'15^Rpotenz(3.693))</returns>
        public static float R15_To_P(float value)
        {
            if (float.IsNaN(value)) return value;
            IRisikoOptions opt = RisikoOptions;
            // P is a fraction, as the scales compare it: rfaktor 0.0004258 (the 0.04258 % above) and
            // rpotenz 3.693 give about 0.0055 for 2 and 0.16 for 5. The result is not clamped, so only inputs between 1 and 5 stay inside
            // the range that P_To_R15 maps back.
            return (float)(opt.rfaktor * Math.Pow(value, opt.rpotenz));
        }

        /// <summary>
        /// Funktion zur Umrechnung von R15 in die Ratingklasse
        /// </summary>
        /// <param name="value">R15</param>
        /// <returns>Rating-Klasse nach BA2004</returns>
        public static string R15_To_Scale(float value)
        {
            // Classify may return null when no class matches, and in that case null is returned.
            RatingClass sd = Scale.Classify(R15_To_P(value));
            return sd == null ? null : sd.rating;
        }

        /// <summary>
        /// Bezeichnung des Ratingjahres
        /// </summary>
        /// <returns>Bezeichnung des Ratingjahres</returns>
        public string RatingYear { get { return NextYear().bezeichnung; } }

        /// <summary>
        /// Risiko als p
        /// </summary>
        /// <returns>Risiko als p</returns>
        public virtual float risiko_p() { return RisikoGesamtrating(RisikoOptions); }

        /// <summary>
        /// Risk15 in zlinie umrechnen
        /// </summary>
        /// <returns>Risiken zul</returns>
        public int Risiko_pToLine() { return m_bgr.Risiko_pToLine(Risiko15, Zukunft15_ToLine(), PoD()); }

        /// <summary>
        /// Risiko15 in zlinie umrechnen
        /// </summary>
        /// <returns>Risiken zul</returns>
        public int Risiko_pToLine(float r, int zline, float pod) { return m_bgr.Risiko_pToLine(r, zline, pod); }

        /// <summary>
        /// Fachlich berechneter Teil der Risiken
        /// </summary>
        /// <param name="options">Optionen</param>
        /// <returns>Fachlicher Anteil der Risiken.</returns>
        public virtual float RisikoGesamtrating(IRisikoOptions options) { return m_bgr.RisikoGesamtrating(this, options, ReferenceYear()); }

        /// <summary>
        /// Ausgabe der Berechnung des Gesamt-Ratings für Risiken mit Berechnung.
        /// </summary>
        /// <param name="options">Optionen</param>
        /// <returns>Text mit einer Ausgabe.</returns>
        public virtual string RisikoGesamtratingText(IRisikoOptions options) { return m_bgr.RisikoGesamtratingText(this, options, ReferenceYear()); }

        /// <summary>
        /// Tabelle für das Rating
        /// </summary>
        /// <param name="r">zeile=r</param>
        /// <param name="z">zeile=z</param>
        public virtual string Tabelle(int r, int z) { return m_bgr.Tabelle(r, z); }

        /// <summary>
        /// Zeichen für die Allgemeine Tabelle des Ratings bestimmen
        /// </summary>
        /// <param name="text">Der erzeugte Text</param>
        /// <returns>Das erzeugte Zeichen</returns>
        public string Zeichen(ref string text) { return m_bgr.Zeichen(this, ref text); }

        /// <summary>
        /// Umrechnung von zukunftspotential + 1 nach zeile
        /// </summary>
        /// <returns>Zeile</returns>
        public int Zukunft15_ToLine() { return m_bgr.Zukunft15_ToLine(Zukunftspotential15()); }

        /// <summary>
        /// Umrechnung von zukunftspotential nach zeile
        /// </summary>
        /// <param name="z">Zukunftspotential</param>
        /// <returns>Zeile</returns>
        public int Zukunft15_ToLine(float z) { return m_bgr.Zukunft15_ToLine(z); }

        /// <summary>
        /// The options are read again on every access, so option changes take effect on the next
        /// calculation.
        /// </summary>
        static IRisikoOptions RisikoOptions { get { return SimOptions.RisikoOptions(); } }

        /// <summary>
        /// Zukunftspotential (r+1) berechnen
        /// </summary>
        public float Zukunftspotential15()
        {
            // Each component is checked for NaN before it is used, and any missing component makes
            // the whole result NaN.
            float zp = 0;
            IRisikoOptions ropts = RisikoOptions;
            double BadInfluence = ropts.BadInfluence;
            double BadInfluenceWeight = ropts.BadInfluenceWeight;

            Zukunftspotential z = ZukunftspotentialGewicht();

            float value = erfolgspotentiale;
            if (float.IsNaN(value)) return float.NaN;
            // Values above BadInfluence are stretched by the excess times BadInfluenceWeight. For
            // example, with BadInfluence 3 and weight 0.5, the value 4 becomes 4.5. Lower values
            // remain as they are.
            if (value > BadInfluence) value += (float)((value - BadInfluence) * BadInfluenceWeight);
            zp += (float)(value * z.erfolgspotentiale);

            value = bankbeziehung;
            if (float.IsNaN(value)) return float.NaN;
            if (value > BadInfluence) value += (float)((value - BadInfluence) * BadInfluenceWeight);
            zp += (float)(value * z.banken);

            // The financial rating is weighted without the BadInfluence stretch that the other
            // three components receive.
            value = Finanzkennzahlen;
            if (float.IsNaN(value)) return float.NaN;
            zp += (float)(value * z.finanzen);

            value = branchen;
            if (float.IsNaN(value)) return float.NaN;
            if (value > BadInfluence) value += (float)((value - BadInfluence) * BadInfluenceWeight);
            zp += (float)(value * z.branchen);

            // The result is clamped to 1..5, which keeps rounding to a table column or index
            // within range.
            return (float)Math.Min(5, Math.Max(1, zp));
        }

        /// <summary>
        /// Text der Zukunft
        /// </summary>
        /// <returns>Text mit Zukunftspotential</returns>
        public string ZukunftspotentialText()
        {
            StringBuilder temp = new StringBuilder();
            Zukunftspotential z = ZukunftspotentialGewicht();

            temp.AppendFormat("Erfolgspotential {0} * {1}\r\n", erfolgspotentiale, z.erfolgspotentiale);
            temp.AppendFormat("Bankbeziehung {0} * {1}\r\n", bankbeziehung, z.banken);
            temp.AppendFormat("Finanzkennzahlen {0} * {1}\r\n", Finanzkennzahlen, z.finanzen);
            temp.AppendFormat("Branchenfragen {0} * {1}\r\n", branchen, z.branchen);

            // The three lines below print the same value; the labels name variants that this
            // method does not compute separately.
            temp.AppendFormat("Zukunftspotential Gesamt:z= {0}\r\n", Zukunftspotential15());
            temp.AppendFormat("Zukunftspotential Gesamt Rechnerisch gedehnt:z= {0}\r\n", Zukunftspotential15());
            temp.AppendFormat("Zukunftspotential Gesamt Visuell gedehnt:z= {0}\r\n", Zukunftspotential15());
            // The percentage comes from R15_To_P applied to the clamped future potential.
            temp.AppendFormat("Zukunftspotential in Prozent (aus rechnerisch gedehntem Wert): z'= {0}\r\n", R15_To_P(Zukunftspotential15())); 
            return temp.ToString();
        }

        public RDoc doc { get { return m_doc; } }

        /// <summary>
        /// Das Finanzrating. 
        /// </summary>
        public virtual float Finanzkennzahlen { get { return (float)Finanzrating().Rating(); } }

        /// <summary>
        /// Die Ratingskala
        /// </summary>
        public static RatingScale Scale => FinanzratingFunction.rconstants.Scale(RisikoOptions.scalename);

        public string ScaleName
        {
            get
            {
                // Reading this property writes the resolved scale name back into the shared
                // options, so an unknown or aliased name is replaced with the actual one. This
                // cast requires the options to be the concrete RisikoOptions type.
                RatingScale scale = FinanzratingFunction.rconstants.Scale(RisikoOptions.scalename);
                ((teldarel.data.RisikoOptions)RisikoOptions).scalename = scale.name;
                return scale.name;
            }
        }
    }
}
