using System.Windows.Forms;
// using Evdavik.Logging;
using Evdavik.Services;
using Evdavik.Properties;
using teldarel.data;
using teldarel.MJPlanung;
using Risiko = teldarel.data.Risiko;
using Jahresabschluss = teldarel.data.Jahresabschluss;
using Evdavik.Aggr;
using norlebex.Risiken;

namespace teldarel.rating
{
    /// <summary>
    /// Berechnung des Gesamt-Ratings, Risiken Sensitivitätsanalysen usw.
    /// </summary>
    public abstract class BaseGesamtRating
    {
        /// <summary>
        /// Die Ergebnisse für r und z
        /// </summary>
        /// <param name="rd">Alle vorhandenen Daten.</param>
        /// <returns>Buch, falls der Wert nicht bestimmt werden konnte</returns>
        public abstract float PoD(BaseRatingData rd);

        /// <summary>
        /// Die Ergebnisse für r und z
        /// </summary>
        /// <param name="rd">Alle vorhandenen Daten.</param>
        /// <returns>Text, falls der Wert nicht bestimmt werden konnte</returns>
        public abstract string PoDText(BaseRatingData rd);

        /// <summary>
        /// Maps the risk value r to a table row; pod is passed so an implementation can force a row
        /// for a high default probability.
        /// </summary>
        public abstract int Risiko_pToLine(float r, int zline, float pod);

        /// <summary>
        /// Risiko15, r, jedoch ohne das Gesamtrating!
        /// </summary>
        /// <param name="rd">Rating Daten</param>
        /// <returns>Gesamtrisiken</returns>
        public abstract float risiko15(BaseRatingData rd);

        /// <summary>
        /// Risiko aus den einzelnen Risiken
        /// </summary>
        /// <param name="rd">Rating Daten</param>
        /// <param name="options">Risikooptionen</param>
        /// <param name="j">Referenzjahresabschluss</param>
        /// <returns>Risiken p, ohne die Zukunft</returns>
        public abstract float RisikoGesamtrating(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j);

        /// <summary>
        /// Risiken p, Gesamtrating für einzelones Risiko gänderte Relevanz
        /// </summary>
        /// <param name="rd">Rating-Daten</param>
        /// <param name="options">Risikooptionen</param>
        /// <param name="j">Referenzjahresabschluss</param>
        /// <param name="korrektrisk">Korrigiertes Risiko</param>
        /// <param name="korrektby">Korrekturwert (Wert der relevanz wird mit korrektby addiert oder subtrahiert)</param>
        /// <returns>Sensitivität des Gesamtratings bzgl zu den einzelnen Risiken</returns>
        public abstract float RisikoGesamtratingSensitivitaet(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j, Risiko korrektrisk, int korrektby);

        /// <summary>
        /// Berechnung der Risiken mit Ausgabe der Berechnungsprozess als Text.
        /// </summary>
        /// <param name="rd">Rating-Daten</param>
        /// <param name="options">Options Daten</param>
        /// <param name="j">Referenzjahresabschluss</param>
        /// <returns>Risiken p mit Rechenweg</returns>
        public abstract string RisikoGesamtratingText(BaseRatingData rd, IRisikoOptions options, Jahresabschluss j);

        /// <summary>
        /// Looks up the class symbol at row r and column z of the combined rating table; both
        /// indices must lie inside that table.
        /// </summary>
        public abstract string Tabelle(int r, int z);

        /// <summary>
        /// Zeichen
        /// </summary>
        /// <param name="rd">Alle Daten</param>
        /// <param name="text">Text</param>
        /// <returns>Zeichen</returns>
        public abstract string Zeichen(BaseRatingData rd, ref string text);

        /// <summary>
        /// Umrechnung von Zukunftspotential nach zline
        /// </summary>
        /// <param name="z">Zukunftspotential</param>
        /// <returns>Zeile</returns>
        public abstract int Zukunft15_ToLine(float z);

        /// <summary>
        /// Protected, so instances come only from subclasses, normally through CreateGesamtRating.
        /// </summary>
        protected BaseGesamtRating() { }

        /// <summary>
        /// Chooses the rating method from the current risk options, so each call reflects the
        /// options set at that moment.
        /// </summary>
        public static BaseGesamtRating CreateGesamtRating()
        {
            // The 2003 method flag selects GesamtRating0; any other setting gives GesamtRating1.
            if (SimOptions.RisikoOptions().methode2003) return new GesamtRating0();
            return new GesamtRating1();
        }

        /// <summary>
        /// One simulation instance is kept per rating object and reused for every maximum-loss call
        /// that uses the default percentile level.
        /// </summary>
        readonly MikroSimulation ms = new MikroSimulation(Evdavik.Central.Instance);
        /// <summary>
        /// HSW ohne Schadenaufteilung berechnen 
        /// </summary>
        protected double Hoechstschaden(Risiko risk) { return ms.EW_HSW(risk).HSW; }

        /// <summary>
        /// HSW ohne Schadenaufteilung mit angegebenem Perzentilniveau berechnen 
        /// </summary>
        /// <param name="risk">Das Risko, für das berechnet wird</param>
        /// <param name="niveau">Das Perzentilniveau, dass für den Value at Risk zugrunde gelegt wird</param>
        /// <returns>value-at-risk</returns>
        protected double Hoechstschaden(Risiko risk, double niveau) { return new MikroSimulation(Evdavik.Central.Instance) { HSWNiveau = niveau }.EW_HSW(risk).HSW; }
    }
}
