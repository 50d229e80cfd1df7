/*
 * Turns a risk score and a future-potential score on a 15-point scale into a probability of
 * default, with a rating class and explanatory text for it. It also folds a list of individual
 * risks into one aggregate risk share: each high-relevance risk contributes a probability p,
 * capped at podmax, and the result is 1 minus the product of all (1 - p). The sensitivity variant
 * changes the relevance of one chosen risk for the length of the calculation and restores it
 * afterwards. The text methods repeat the same formulas so that constants and intermediate values
 * can be shown. Financial figures are read from the Jahresabschluss by string key.
 */
using System;
using System.Windows.Forms;
using norlebex.gesamtrating;
using norlebex.Risiken;
using teldarel.data;
using Risiko = teldarel.data.Risiko;
using static teldarel.MJPlanung.FinanzratingFunction;
using teldarel.rating;

namespace teldarel.rating
{
    /// <summary>
    /// Rating variant whose PoD weights the larger of the two 15-scale scores twice before
    /// converting it back to a probability.
    /// </summary>
    public class GesamtRating1 : BaseGesamtRating
    {
        /// <summary>
        /// Pd = (Max(r15, z15) + r15 + z15) / 3 
        /// </summary>
        public override float PoD(BaseRatingData rd)
        {
            var r = rd.Risiko15;
            var z = rd.Zukunftspotential15();
            // Example: r = 5 and z = 8 give (8 + 5 + 8) / 3 = 7, so the larger score counts double
            // before R15_To_P converts the average.
            return BaseRatingData.R15_To_P((System.Math.Max(r, z) + r + z) / 3);
        }
        public teldarel.data.RatingClass PoDClass(BaseRatingData rd)
        {
            // Classifies the value returned by rd.PoD() on the shared scale; Zeichen treats a null
            // class as undefined.
            return BaseRatingData.Scale.Classify(rd.PoD());
        }

        /// <summary>
        /// Pd = (Max(r15, z15) + r15 + z15) / 3 
        /// </summary>
        public override string PoDText(BaseRatingData rd)
        {
            // Gets the risk score by converting risiko_p to the 15-scale rather than by reading
            // Risiko15.
            float r = BaseRatingData.P_To_R15(rd.risiko_p());
            float z = rd.Zukunftspotential15();

            var t = new System.Text.StringBuilder();
            t.AppendFormat("Pod = (Max(r,z)+r+z)/3 = {0}\r\n", BaseRatingData.R15_To_P((System.Math.Max(r, z) + r + z) / 3));
            t.AppendFormat("r'={0:0.00%} z'={1:0.00%}, POD = {2:0.00%}\r\n", rd.risiko_p(), BaseRatingData.R15_To_P(rd.Zukunftspotential15()), PoD(rd));

            var pd = PoD(rd);
            teldarel.data.RatingClass pdklasse = PoDClass(rd);
            // The final PoD line with its class is only appended when the PoD is a number; a NaN
            // PoD leaves just the two formula lines.
            if (!System.Single.IsNaN(pd)) t.AppendFormat("PoD = {0:0.00%} => {1}", pd, pdklasse.rating);
            return t.ToString();
        }

        /// <summary>
        /// Rundet den Risikofaktoren-Anteil auf die Rating-Zeile.
        /// </summary>
        /// <param name="r">Rating Risikofaktoren-Anteil</param>
        public override int Risiko_pToLine(float r, int zline, float pod)
        {
            if (!Single.IsNaN(r)) return (Int32)System.Math.Round(System.Math.Round((Double)r));
            return 0;
        }

        public override float risiko15(BaseRatingData rd)
        {
            return BaseRatingData.P_To_R15(rd.risiko_p());
        }

        /// <summary>
        /// Berechetn aus KW/EK der Risiken-Anteil (gilt für alle haben)
        /// </summary>
        public override float RisikoGesamtrating(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j)
        {
            // Delegates to RRisikoGesamtrating with the risks from rd.
            return RRisikoGesamtrating(rd.risiken(), options, j);
        }
        public override float RisikoGesamtratingSensitivitaet(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j, Risiko korrektrisk, Int32 korrektby)
        {
            var risiken = rd.risiken();
            // With no risks the aggregate risk share is 0, not NaN.
            if (risiken == null || risiken.Length == 0) return 0;
            float r = 1;
            // rtf set gives lambda 0, which in the formulas below selects the term that divides by
            // equity, shareholder liabilities and EBIT; rtf clear gives 1, which selects the term
            // that divides by ekqmean and the balance sheet total.
            float lambda1 = options.rtf ? 0 : 1;
            float lambda1a;
            float lambda2 = lambda1;
            lambda1a = lambda1;

            // With lambda2 = 1 this is exactly 1; with lambda2 = 0 it reduces to the equity-ratio
            // power term raised to p2.
            float lambda2a = lambda2 + (Single)((1 - lambda2) * System.Math.Pow(options.ekqmean * (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]) / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"]), options.p2));
            foreach (var item in risiken)
            {
                // Reference comparison, so only the very Risiko instance that was passed in has
                // its relevance changed.
                if (item == korrektrisk)
                {
                    double byfactor;
                    var rel = item.Relevanz;
                    // The changed relevance is clamped to 1..5, so relevance 4 with korrektby +3
                    // becomes 5 and relevance 2 with -4 becomes 1.
                    item.Relevanz = new teldarel.data.relevanz(System.Math.Min(5, System.Math.Max(1, rel.Value + korrektby)));
                    // Any korrektby of 0 or less halves the factor.
                    if (korrektby > 0) byfactor = 2;  //Relevanz wird hochgesetzt --> HSW verdoppeln
                    else byfactor = 0.5;
                    // Tests the adjusted relevance, so raising a risk into the high range can
                    // switch it onto the damage-based formula.
                    if (item.HatSchaeden() & item.Relevanz.IsHigh)
                    {
                        var hd = Hoechstschaden(item);
                        // Only when the risk was already high before the change are both the 0.05
                        // probability and the damage amount scaled by byfactor; a risk that has
                        // just become high uses the unscaled formula.
                        if (rel.IsHigh & item.Relevanz.IsHigh)
                            r = (float)(r * (1 - System.Math.Min(options.podmax, 0.05 * byfactor * (lambda1a * System.Math.Pow(hd * byfactor / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1) + (1 - lambda1a) * System.Math.Pow(hd * byfactor / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
                        else
                            r = (float)(r * (1 - System.Math.Min(options.podmax, 0.05 * (lambda1a * System.Math.Pow(hd / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1) + (1 - lambda1a) * System.Math.Pow(hd / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
                    }
                    else
                        r = (float)(r * (1 - System.Math.Min(options.podmax, lambda2a * options.PodRelevanz(item.Relevanz))));
                    // Restores the original relevance so that rd's risks are left as they were
                    // once the loop finishes.
                    item.Relevanz = rel;
                }
                else if (item.Relevanz.IsHigh)
                    //hier benutze ich die Nicht-Sensitivitäts-relevanzen
                    if (item.HatSchaeden())
                    {
                        var hd = Hoechstschaden(item);
                        // Every other risk is evaluated with its own, unchanged relevance.
                        r = (float)(r * (1 - System.Math.Min(options.podmax, 0.05 * (lambda1a * System.Math.Pow(hd / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1) + (1 - lambda1a) * System.Math.Pow(hd / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
                    }
                    else
                        r = (float)(r * (1 - System.Math.Min(options.podmax, (lambda2a * options.PodRelevanz(item.Relevanz)))));
            }
            // Example: factors 0.9 and 0.8 leave r = 0.72, so the aggregate risk share is 0.28.
            return (1 - r);
        }


        /// <summary>
        /// Berechetn aus KW/EK der Risiken-Anteil (gilt für alle haben) nur Ergebnis
        /// </summary>
        public override String RisikoGesamtratingText(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j)
        {
            var sb = new System.Text.StringBuilder();
            var risiken = rd.risiken();
            // With no risks the text contains only this message and no constants.
            if (risiken == null || risiken.Length == 0) sb.Append("Keine Risiken vorhanden\r\n");
            else
            {
                sb.Append("Konstanten:\r\n");
                sb.AppendFormat("PoD für Relevanz5 {0}\r\n", options.PoDRelevanz5);
                sb.AppendFormat("PoD für Relevanz4 {0}\r\n", options.PoDRelevanz4);
                sb.AppendFormat("PoD für Relevanz3 {0}\r\n", options.PoDRelevanz3);
                sb.AppendFormat("p1 {0}\r\n", options.p1);
                sb.AppendFormat("p2 {0}\r\n", options.p2);
                sb.AppendFormat("PodMax {0}\r\n", options.podmax);
                sb.AppendFormat("EKQmean {0}\r\n", options.ekqmean);
                sb.Append("\r\n");
                // These display lines read the keys shown here; the formulas below read other keys
                // from j.
                sb.AppendFormat("EK {0}\r\n", j["eigenkapitalwirtschaftlichbereinigt"]);
                sb.AppendFormat("EBIT {0}\r\n", j["EBIT"]);
                sb.AppendFormat("Bilanzsumme {0}\r\n", j["BilanzSummeBereinigt"]);
                sb.Append("\r\n");

                float r = 1;
                float lambda1 = options.rtf ? 0 : 1;
                float lambda1a;
                float lambda2 = lambda1;
                lambda1a = lambda1;
                sb.AppendFormat("Lambda1 {0}\r\n", lambda1a);
                sb.AppendFormat("Lambda2 {0}\r\n", lambda2);
                sb.Append("\r\n");
                // Same value as lambda2a in the sensitivity method.
                double t1a = lambda2 + (Single)((1 - lambda2) * System.Math.Pow(options.ekqmean * (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]) / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"]), options.p2));
                sb.AppendFormat("t1 {0}\r\n", t1a);

                foreach (var item in risiken)
                {
                    // Prints the running product before each risk, so the first line always shows
                    // 1.
                    sb.AppendFormat("Produkt aller (1-p) = {0}\r\n", r);
                    sb.Append("Risiko " + item.bezeichnung() + "\r\n" + "Relevanz " + item.Relevanz + "\r\n");
                    if (item.Relevanz.IsHigh)
                    {
                        var hd = Hoechstschaden(item);

                        sb.AppendFormat("HSW {0}\r\n", hd);
                        // The damage-based probability shown here is the fixed 0.05 that is also
                        // used in the formula.
                        sb.AppendFormat("PHSW {0}\r\n", 0.05);

                        if (item.HatSchaeden())
                        {
                            sb.AppendFormat("Pi {0}\r\n", System.Math.Min(options.podmax, 0.05 * (lambda1a * System.Math.Pow(hd / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1) + (1 - lambda1a) * System.Math.Pow(hd / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1))));
                            // The expression from the Pi line is evaluated again here, so the
                            // displayed Pi and the factor applied stay identical.
                            r = (float)(r * (1 - System.Math.Min(options.podmax, 0.05 * (lambda1a * System.Math.Pow(hd / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1) + (1 - lambda1a) * System.Math.Pow(hd / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
                        }
                        else
                        {
                            var podj = t1a * options.PodRelevanz(item.Relevanz);
                            r = (float)(r * (1 - System.Math.Min(options.podmax, podj)));
                            sb.AppendFormat("Pi {0}\r\n", System.Math.Min(options.podmax, podj));
                        }
                    }
                    sb.Append("\r\n");
                }

                // The final product and 1 minus it match the pair returned by the sensitivity
                // method when no risk is changed.
                sb.AppendFormat("Produkt aller (1-p) = {0}\r\n", r);
                sb.AppendFormat("1 - Produkt aller (1-p) = Endergebnis r= {0}\r\n", 1 - r);
            }
            return sb.ToString();
        }

        public float RRisikoGesamtrating(Risiko[] risiken, IRisikoOptions options, Jahresabschluss j)
        {
            // No risks give a share of 0.
            if (risiken == null || risiken.Length == 0) return 0;
            float r = 1;
            // Only the equity-ratio power term, without the lambda blend; it scales the
            // relevance-based probability when rtf is set.
            float t1 = (Single)System.Math.Pow(options.ekqmean * (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]) / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"]), options.p2);
            foreach (var item in risiken)
                if (item.Relevanz.IsHigh)
                {
                    double p;
                    if (item.HatSchaeden())
                    {
                        //Werte aus Exact verwenden, wenn möglich
                        //Diese Prozedur funktioniert nur für Exact-Prozesse, andere Prozesse haben immer eine Wahrscheinlichkeit von -1 und es muss die alte Routine verwendet werden:
                        //1. gefahdenes Vermögen ermitteln (Hoechstschaden / Feststellungsmaximum)
                        //2. 95%-Quantile des Schadens bewerten
                        //3. Schaden/EK ist p1
                        int exactschaden = item.PureBinomial();
                        double hsw, wks;

                        // The exact damage entry is only used when PureBinomial returned an index
                        // of 0 or more, HSW estimation is enabled in the options and the global
                        // MikroSimulation switch does not disable it.
                        if (exactschaden >= 0 & options.HSWSchaetzung && !norlebex.Risiken.MikroSimulation.DisableHSWSchaetzung)
                        {
                            // Takes the damage amount and the probability from the same damage
                            // entry at that index.
                            hsw = item.schaeden[exactschaden].erwartungswert;
                            wks = item.schaeden[exactschaden].haeufigkeit;
                        }
                        else
                        {
                            // The fallback probability is 0.05, and 1 - wks = 0.95 is the level
                            // passed to Hoechstschaden.
                            wks = 0.05;
                            //Feststellungsmaximum
                            hsw = Hoechstschaden(item, 1 - wks);
                        }

                        // rtf chooses the denominator: ekqmean times the sum of total assets and
                        // advance payments, or equity plus shareholder liabilities plus EBIT.
                        if (options.rtf)
                            p = wks * System.Math.Pow(hsw / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1);
                        else
                            p = wks * System.Math.Pow(hsw / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1);
                    }
                    else
                    {
                        //Vorhandene Schäden nicht vorhanden
                        p = options.PodRelevanz(item.Relevanz);
                        // Without rtf the relevance-based probability is used unscaled.
                        if (options.rtf) p *= t1;
                    }
                    // Caps each probability at podmax; with podmax 0.2 and p 0.35 the factor is
                    // 0.8.
                    r = (float)(r * (1 - System.Math.Min(options.podmax, p)));
                }
            return (1 - r);
        }
        /// <summary>
        /// Berechnet aus den beiden "Vertragsrating" Zukunft und Vergangenheit das Tabellen-Rating.
        /// </summary>
        public override string Tabelle(int r, int z)
        {
            // Both indices are shifted by one, so r = 0 reads row 1 and r = -1 reads row 0 of
            // ShowMatrix.
            return rconstants.ShowMatrix[r + 1, z + 1];
        }

        /// <summary>
        /// Berechnet aus dem PoD das Aktuelle Finanzielle Gesamtrating-Zeichen
        /// </summary>
        public override string Zeichen(BaseRatingData rd, ref string text)
        {
            teldarel.data.RatingClass pdklasse = PoDClass(rd);
            // No class found: the text is cleared and the marker "n.def" is returned in place of a
            // rating.
            if (pdklasse == null)
            {
                text = String.Empty;
                return "n.def";
            }
            // Returns the rating string and passes the class comment back through the ref
            // parameter.
            text = pdklasse.comment;
            return pdklasse.rating;
        }
        public override Int32 Zukunft15_ToLine(float z)
        {
            // Same rounding rule as Risiko_pToLine, with NaN mapped to 0.
            if(!Single.IsNaN(z))
                return (Int32)System.Math.Round(System.Math.Round((Double)z));
            else
                return 0;
        }
    }
    /// <summary>
    ///GesamtRating Attribut, der ein entsprechendes Typattribut zurückgibt.
    /// </summary>
    public class GesamtRatingAttribute : Evdavik.Infrastructure.Attributes.EnumClassAttribute
    {
        /// <summary>
        /// Passes name and description straight on to the base attribute.
        /// </summary>
        public GesamtRatingAttribute(string name, string description)
            : base(name, description)
        {
        }
        public override string EnumName
        {
            get
            {
                // Fixed enum name that is the same for every instance of this attribute.
                return "Gesamtrating";
            }
        }
    }
}
