/*
 * Rates a company under the 2003 method from two inputs that BaseRatingData supplies: a risk
 * probability r' and a future-potential grade z, which R15_To_P converts to a probability z'. PoD
 * takes the larger of the two, and GesamtRating and Zeichen map it onto six classes through the
 * ascending limits in gscale. RisikoGesamtrating combines the single risks as 1 minus the product
 * of (1 - p) over all risks, and the Sensitivitaet and Text variants repeat that same loop. The
 * Sensitivitaet variant changes one risk's relevance for a single step, and the Text variant
 * records each step as it goes.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.Properties;
using Evdavik.Services;
using teldarel.data;
using teldarel.MJPlanung;

namespace teldarel.rating
{
    /// <summary>
    /// Methode 2003
    /// </summary>
    public class GesamtRating0 : BaseGesamtRating
    {
        // Statische Tabelle
        private static string[] _Text = new string[] {"hohe Bonität, sehr geringes Insolvenzrisiko",
                                                     "überdurchschnittliche Bonität, etwas erhöhtes Insolvenzrisiko",
                                                     "noch gute Bonität, mittleres Insolvenzrisiko",
                                                     "vertretbare Bonität, erhöhtes Insolvenzrisiko",
                                                     "schlechte Bonität, hohes Insolvenzrisiko",
                                                     "geringste Bonität, höchstes Insolvenzrisiko"};

        /// <summary>
        /// Runs parallel to _Text: index 0 to 5 is the class from GesamtRating, and the same index
        /// picks the symbol here and the description in _Text.
        /// </summary>
        private static string[] _Zeichen = new string[] {"AAA/AA",
                                                         "A",
                                                         "BBB",
                                                         "BB",
                                                         "B",
                                                         "CCC"};

        /// <summary>
        /// Rows are r' grades 1 to 4 and columns are z rounded to 1..5; risiko15 returns the first
        /// row whose limit exceeds the PoD. Example: z 2 (column 1) and PoD 0.01 fail 0.0047 and
        /// 0.00781, pass 0.022, so row 2 gives grade 3.
        /// </summary>
        protected static float[,] pscale = new float[,] {{0.00033f,  0.0047f,  0.0172f,  0.0619f, 0f},
                                                    {0.00154f,  0.00781f, 0.0266f,  0.0877f, 0f},
                                                    {0.00781f,  0.022f,   0.03614f, 0.11346f, 0f},
                                                    {0.03614f,  0.03614f, 0.11346f, 0.11346f, 0f},
                                                    {0.11346f, 0.11346f,    1000f,    1000f, 1000f}};
        // Gesamt-Egebnis der Koordinaten 
        // Spalte 1-5 = z-Achse
        // Zeile  1-5 = r-Achse
        private static int[,] table = new int[,] {{0, 2, 3, 4, 5},
                                              {1, 2, 3, 4, 5},
                                              {2, 3, 3, 4, 5},
                                              {3, 3, 4, 5, 5},
                                              {4, 4, 5, 5, 5}};

        // Dynamische Tabelle
        // Für dynamische Grenzen
        private float[] gscale = new float[] { 0.00033f, 0.00154f, 0.00781f, 0.03614f, 0.11346f };

        /// <summary>
        /// Class index 0 to 5 by the first gscale limit the PoD stays below. Example: PoD 0.01 is
        /// not below 0.00033, 0.00154 or 0.00781 but is below 0.03614, so the class is 3 ("BB").
        /// </summary>
        protected int GesamtRating(BaseRatingData rd)
        {
            float pod = PoD(rd);
            // -1 marks an undeterminable PoD; Zeichen turns it into "n.def".
            if (float.IsNaN(pod)) return -1;
            for (int i = 0; i <= 4; i++)
                if (pod < gscale[i])
                    return i;
            // Reached for PoD at or above 0.11346, the last limit, giving "CCC".
            return 5;
        }

        /// <summary>
        /// Berechnung von P und R, danach der MAX-Funktion und Rückgabe von p.
        /// </summary>
        /// <param name="rd">Alle Rating Daten</param>
        /// <returns>Also R oder P des Objektes (POD)</returns>
        public override float PoD(BaseRatingData rd)
        {
            // The future potential, clamped to 1..5, becomes a probability, and the worse of it
            // and the risk probability counts. Example: z' 0.0055 and r' 0.02 give PoD 0.02.
            float p = BaseRatingData.R15_To_P(rd.Zukunftspotential15());
            if (!float.IsNaN(p))
                p = Math.Max(p, rd.risiko_p());
            return p;
        }

        /// <summary>
        /// Berechnung von P und R, danach der MAX-Funktion und Rückgabe eines Textes mit der Berechnung.
        /// </summary>
        /// <param name="rd">Alle Rating Daten</param>
        /// <returns>Der Text mit den Berechnungen</returns>
        public override string PoDText(BaseRatingData rd)
        {
            // The first line calls rd.PoD(), which goes back through m_bgr and so normally gives
            // the same value as the PoD call below.
            string ret = string.Format("r'={0:0.00%} z'={1:0.00%}, POD = {2:0.00%}\r\n", rd.risiko_p(), BaseRatingData.R15_To_P(rd.Zukunftspotential15()), rd.PoD()) +
                         string.Format("Scala: {0:0.00%} {1:0.00%} {2:0.00%} {3:0.00%} {4:0.00%}\r\n", gscale[0], gscale[1], gscale[2], gscale[3], gscale[4]) +
                         string.Format("Stufe: {0} {1} {2} {3} {4} {5}\r\n", _Zeichen[0], _Zeichen[1], _Zeichen[2], _Zeichen[3], _Zeichen[4], _Zeichen[5]);
            float pod = PoD(rd);
            if (!float.IsNaN(pod))
            {
                bool ok = false;
                // Same search as GesamtRating, with the matching limit and symbol written into the
                // text.
                for (int i = 0; i <= 4; i++)
                    if (pod < gscale[i])
                    {
                        ret += string.Format("{0:0.00%} < {1:0.00%} => Gesamt = {2}\r\n", pod, gscale[i], _Zeichen[i]);
                        ok = true;
                        break;
                    }
                // No limit matched, so the PoD is at or above the last one and the class is the
                // sixth symbol.
                if (!ok)
                    ret += string.Format("Gesamt: {0:0.00%} = {1}\r\n", pod, _Zeichen[5]);
            }
            return ret;
        }

        public override int Risiko_pToLine(float r, int zline, float pod)
        {
            if (zline < 3 & pod > 0.1135) return 0; // Gesamtyrating 5
            if (float.IsNaN(r)) return 0;
            return (int)Math.Round(Math.Round(r));
        }

        /// <summary>
        /// Methode 2003: R'(15), für Gesamtrating...
        /// </summary>
        /// <param name="rd">Alle Rating Daten</param>
        /// <returns>R'(15)</returns>
        public override float risiko15(BaseRatingData rd)
        {
            float pod = rd.PoD();
            float risk = rd.risiko_p();
            float z = rd.Zukunftspotential15();

            // Only z is checked here; a NaN PoD makes every comparison below false and yields 5.
            if (float.IsNaN(z)) return z;

            // Zukunftspotential15 clamps z to 1..5, so the column index stays within 0..4. A
            // rounded z of 5 selects column 4, whose limits are all 0, so the loop never matches
            // and the result is 5.
            int zIndex = (int)Math.Round(Math.Round(z) - 1);

            for (int i = 0; i <= 3; i++)
                if (pod < pscale[i, zIndex])
                    return i + 1;
            return 5;
        }

        /// <summary>
        /// Fachlich berechneter Teil der Risiken
        /// </summary>
        /// <param name="options">Optionen</param>
        /// <param name="rd">Gesamt-Rating-Daten</param>
        /// <param name="j">Referenzjahr</param>
        /// <returns>Fachlicher Anteil der Risiken.</returns>
        public override float RisikoGesamtrating(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j)
        {
            double epsilon2;
            var relevanz = Evdavik.Services._RIServicesExtension.Risikorelevanz(rd.doc.doc);
            // The damage ceiling is the larger of four times the relevance value and the equity in
            // the reference year.
            float swmax = (float)Math.Max(4d * relevanz.wert, ((PropertyProvider)rd.ReferenceYear())["eigenkapital"]);

            Risiko[] risks = rd.risiken();
            // Without risks the risk probability is 0, so PoD then rests on z' alone.
            if (risks == null || risks.Length == 0)
                return 0;

            float product = 1.0f;    // Produkt

            // epsilon2 is 1/(swmax*epsilon)^2, so 0.05*HSW^2*epsilon2 equals
            // 0.05*(HSW/(swmax*epsilon))^2. A zero product would divide by zero, so it is set to 0
            // instead, and every high-relevance risk within the ceiling then contributes a factor
            // of 1.
            if (swmax * options.epsilon == 0d)
                epsilon2 = 0;
            else
                epsilon2 = 1d / (swmax * options.epsilon * swmax * options.epsilon);

            foreach (Risiko risk in risks)
            {
                // A risk with damage scenarios and high relevance is weighted by its simulated
                // maximum damage. Other risks use the option's fixed probability for their
                // relevance, and risks that meet neither test leave the product unchanged.
                if (risk.HatSchaeden() & risk.Relevanz.IsHigh)
                {
                    double HSW = Hoechstschaden(risk);
                    // Above the ceiling the risk counts as a flat 5 % probability. Below it, with
                    // swmax 1,000,000 and epsilon 1, an HSW of 500,000 gives 0.05*0.25 = 0.0125
                    // and a factor of 0.9875.
                    if (HSW > swmax)
                        product *= 0.95f;
                    else
                        product *= (float)(1.0 - Math.Min(1.0, 0.05 * HSW * HSW * epsilon2));
                }
                else if (risk.Relevanz.IsValid5)
                    product *= 1.0f - (float)options.PodRelevanz(risk.Relevanz);
            }
            // This is the chance that at least one risk occurs when the risks are treated as
            // independent. Example: factors 0.95 and 0.9875 give product 0.938125, so r' =
            // 0.061875.
            return 1.0f - product;
        }

        /// <summary>
        /// Fachlich berechneter Teil der Risiken, Sensitivität bzgl des Risikos korrektrisk mit der Relevanz-Korrektur korrektby
        /// </summary>
        /// <param name="options">Optionen</param>
        /// <param name="rd">Gesamt-Rating-Daten</param>
        /// <param name="j">Referenzjahr</param>
        /// <param name="korrektrisk">Sensitivität des Gesamtratings bzgl zu dem Risiko</param>
        /// <param name="korrektby">Korrekturwert (Wert der relevanz wird mit korrektby addiert oder subtrahiert)</param>
        /// <returns>Sensitivität des Gesamtratings bzgl zu dem Risiko[@korrektrisk]</returns>
        public override float RisikoGesamtratingSensitivitaet(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j, Risiko korrektrisk, int korrektby)
        {
            double epsilon2;
            var risikorelevanz = Evdavik.Services._RIServicesExtension.Risikorelevanz(rd.doc.doc);
            float swmax = (float)Math.Max(4d * risikorelevanz.wert, ((PropertyProvider)rd.ReferenceYear())["eigenkapital"]);

            Risiko[] risks = rd.risiken();
            if (risks == null || risks.Length == 0)
                return 0;

            float product = 1.0f;    // Produkt

            if (swmax*options.epsilon == 0d)
                epsilon2 = 0;
            else
                epsilon2 = 1d / (swmax * options.epsilon * swmax * options.epsilon);

            foreach (Risiko risk in risks)
            {
                // Only the one risk object passed in, compared by reference, is recalculated with
                // the changed relevance; every other risk goes through the normal path below.
                if (ReferenceEquals(risk, korrektrisk))
                {
                    relevanz orel = risk.Relevanz;
                    // The relevance is shifted by korrektby and kept within 1..5; the risk's own
                    // property is overwritten, so the loop body reads the changed value.
                    risk.Relevanz = new relevanz(Math.Min(5, Math.Max(1, orel.Value + korrektby)));
                    double HSWFactor;
                    // Any korrektby that is not positive, including 0, halves the damage. Because
                    // the factor enters squared, the probability term becomes 4 times or a quarter
                    // as large.
                    if (korrektby > 0) HSWFactor = 2; else HSWFactor = 0.5;
                    if (risk.HatSchaeden() & risk.Relevanz.IsHigh)
                    {
                        double HSW = Hoechstschaden(risk);

                        // The damage is scaled only when the relevance was already high before the
                        // shift; a risk that becomes high only through the shift uses its unscaled
                        // HSW.
                        if (orel.IsHigh)
                        {
                            if (risk.Relevanz.IsHigh)
                            {
                                if (HSW*HSWFactor > swmax)
                                    product *= 0.95f;
                                else
                                    product *= (float)(1.0 - Math.Min(1.0, 0.05 * HSW * HSW * HSWFactor*HSWFactor * epsilon2));
                            }
                            else
                            {
                                if (HSW > swmax)
                                    product *= 0.95f;
                                else
                                    product *= (float)(1.0 - Math.Min(1.0, 0.05 * HSW * HSW * epsilon2));
                            }
                        }
                        else
                        {
                            if (HSW > swmax)
                                product *= 0.95f;
                            else
                                product *= (float)(1.0 - Math.Min(1.0, 0.05 * HSW * HSW * epsilon2));
                        }
                    }
                    else if (risk.Relevanz.IsValid5)
                        product *= 1.0f - (float)options.PodRelevanz(risk.Relevanz);
                    // Restores the original relevance, so later rating calls on the same risk
                    // objects see the value they had before.
                    risk.Relevanz = orel;
                }
                else
                {
                    if (risk.HatSchaeden() & risk.Relevanz.IsHigh)
                    {
                        double HSW = Hoechstschaden(risk);
                        if (HSW > swmax)
                            product *= 0.95f;
                        else
                            product *= (float)(1.0 - Math.Min(1.0, 0.05 * HSW * HSW * epsilon2));
                    }
                    else if (risk.Relevanz.IsValid5)
                        product *= 1.0f - (float)options.PodRelevanz(risk.Relevanz);
                }
            }
            return 1.0f - product;
        }

        /// <summary>
        /// Ausgabe der Berechnung des Gesamt-Ratings für Risiken mit Berechnung.
        /// </summary>
        /// <param name="options">Optionen</param>
        /// <param name="rd">Gesamt-Rating-Daten</param>
        /// <param name="j">Referenzjahr</param>
        /// <returns>Text mit einer Ausgabe.</returns>
        public override string RisikoGesamtratingText(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j)
        {
            // Repeats the calculation of RisikoGesamtrating step by step, so the text and the
            // number stay in line only while both are changed together.
            var relevanz = Evdavik.Services._RIServicesExtension.Risikorelevanz(rd.doc.doc);
            float swmax = (float)Math.Max(4d * relevanz.wert, ((PropertyProvider)rd.ReferenceYear())["eigenkapital"]);

            StringBuilder sb = new StringBuilder();

            Risiko[] risks = rd.risiken();

            // For no risks the text holds only this line, and the computed result is 0.
            if (risks == null || risks.Length == 0)
                sb.Append("Keine Risiken vorhanden\r\n");
            else
            {
                sb.Append("Konstanten:\r\n");
                sb.AppendFormat("PoD für Relevanz5 {0}\r\n", options.PoDRelevanz5);
                sb.AppendFormat("PoD für Relevanz4 {0}\r\n", options.PoDRelevanz4);
                sb.AppendFormat("PoD für Relevanz3 {0}\r\n", options.PoDRelevanz3);
                sb.AppendFormat("epsilon {0}\r\n", options.epsilon);
                sb.AppendFormat("SWMAX {0}\r\n", swmax);
                sb.Append("\r\n");
                double epsilon2;
                float product = 1.0f;    // Produkt

                if (swmax*options.epsilon == 0d)
                    epsilon2 = 0;
                else
                    epsilon2 = 1d / (swmax * options.epsilon * swmax * options.epsilon);

                foreach (Risiko risk in risks)
                {
                    // The running product is written before each risk, so each entry shows the
                    // state that risk started from.
                    sb.AppendFormat("Produkt aller (1-p) = {0}\r\n", product);
                    sb.Append("Risiko " + risk.bezeichnung() + "\r\nRelevanz " + risk.Relevanz.ToString() + "\r\n");
                    if (risk.HatSchaeden() & risk.Relevanz.IsHigh)
                    {
                        double HSW = Hoechstschaden(risk);
                        if (HSW > swmax)
                        {
                            sb.AppendFormat("P={0} (Eintrittswahrscheinlichkeit Höchstschaden\r\n", 0.05);
                            product *= 0.95f;
                        }
                        else
                        {
                            sb.AppendFormat("P={0} Min(1, (PHSW*(HSW/SWMAX/EPS)^2))\r\n", Math.Min(1.0, 0.05 * HSW * HSW * epsilon2));
                            product *= (float)(1.0 - Math.Min(1.0, 0.05 * HSW * HSW * epsilon2));
                        }
                    }
                    else if (risk.Relevanz.IsValid5)
                    {
                        sb.AppendFormat("P={0} [keine Szenarien oder Relevanz<3]\r\n", options.PodRelevanz(risk.Relevanz));
                        product *= 1.0f - (float)options.PodRelevanz(risk.Relevanz);
                    }
                    sb.Append("\r\n");
                }
                sb.AppendFormat("Produkt aller (1-p) = {0}\r\n", product);
                sb.AppendFormat("1 - Produkt aller (1-p) = Endergebnis r= {0}\r\n", 1.0f - product);
            }
            return sb.ToString();
        }

        /// <summary>
        /// table[r, z] selects one of the six symbols. Both indices must be 0..4, since the array
        /// is 5 by 5. Example: r 2 and z 1 give 3, which is "BB".
        /// </summary>
        public override string Tabelle(int r, int z) { return _Zeichen[table[r, z]]; }

        /// <summary>
        /// Zeichen für die Allgemeine Tabelle des Ratings bestimmen
        /// </summary>
        /// <param name="rd">Gesamt-Rating-Daten</param>
        /// <param name="text">Der erzeugte Text</param>
        /// <returns>Das erzeugte Zeichen</returns>
        public override string Zeichen(BaseRatingData rd, ref string text)
        {
            int gesamt = GesamtRating(rd);
            // Only the -1 from an undeterminable PoD falls outside 0..5 here. It returns "n.def"
            // with an empty text instead of indexing the arrays.
            if (gesamt < 0 | gesamt > 5)
            {
                text = string.Empty;
                return "n.def";
            }
            text = _Text[gesamt];
            return _Zeichen[gesamt];
        }

        /// <summary>
        /// Umrechnung falls Zukunftspotential < 1 oder NaN
        /// </summary>
        /// <param name="z">Zukunftspotential P'(15)</param>
        /// <returns>Zukunftspotential</returns>
        public override int Zukunft15_ToLine(float z)
        {
            if (float.IsNaN(z)) return 0;
            return (int)Math.Round(Math.Round(z));
        }
    }
}
