using System;
using Evdavik.Sim;
namespace norlebex.Sanierung.Kredite
{
    public class Wertaenderungen
    {

        protected readonly double AnteilAmUnternehmen;
        protected readonly double AnteilAmUnternehmen2;
        protected readonly double EKVorjahr1;
        protected readonly double EKZInvestor;
        protected readonly double ZuflussGeselllschafter;


        /// <summary>
        /// Share 1 goes to the investor. The old owners keep the complement.
        /// </summary>
        public Wertaenderungen(SaniParameter sp, double ekvorjahr)
        {
            this.ZuflussGeselllschafter = sp.ZuflussGesellschafter;
            this.AnteilAmUnternehmen = sp.AnteilAmUnternehmen;
            this.AnteilAmUnternehmen2 = 1.0 - this.AnteilAmUnternehmen;
            this.EKZInvestor = sp.EKZInvestor;
            // Previous-year equity is floored at 1, so the old owners' baseline is never below 1.
            this.EKVorjahr1 = Math.Max(1.0, ekvorjahr);
        }

        /// <summary>
        /// Berechnet die Wertänderung nach Kennzahlmethode für den Altgesellschafter.
        /// </summary>
        public double Alteigentuemer1(double Wertgrundlage_ohneSanierung,
            double Wertgrundlage_mitSanierung,
            double nettobankverbindlichkeiten_mitSanierung,
            double nettobankverbindlichkeiten_ohneSanierung)
        {
            // Inflow plus the old owners' share of equity with restructuring, minus the larger of
            // the floored previous-year equity and the equity without restructuring. Example:
            // inflow 10, share 0.6, values 500 − 300, baseline max(50, 120) gives 10 + 0.6 × 200 −
            // 120 = 10.
            return this.ZuflussGeselllschafter
                + this.AnteilAmUnternehmen2 *
                (Wertgrundlage_mitSanierung - nettobankverbindlichkeiten_mitSanierung)
                - Math.Max(this.EKVorjahr1, Wertgrundlage_ohneSanierung
                - nettobankverbindlichkeiten_ohneSanierung);
        }

        /// <summary>
        /// Berechnet die Wertänderung der Altgesellschafter für DCF-Modell
        /// </summary>
        public double Alteigentuemer2(double Unternehmenswert_ohneSanierung, double Unternehmenswert_mitSanierung)
        {
            // max. wegen Antrag auf Haftkapital-Herabsetzung bzw. Ausrinnen der Forderung, 
            // vereinfacht(vgl. Scheffler. S.257)
            return this.ZuflussGeselllschafter
                + this.AnteilAmUnternehmen2 * Unternehmenswert_mitSanierung
                - Math.Max(this.EKVorjahr1, Unternehmenswert_ohneSanierung);
        }

        /// <summary>
        /// Berechnet die Wertänderung für den Investor nach Unternehmensbewertungsmethode
        /// </summary>
        public double Investor1(double Wertgrundlage_mitSanierung)
        {
            // Example: share 0.4, value 200, investor equity contribution 50 gives 0.4 × 200 − 50
            // = 30.
            return this.AnteilAmUnternehmen * Wertgrundlage_mitSanierung - this.EKZInvestor;
        }

        /// <summary>
        /// Berechnet die Wertänderung für den Investor nach DCF-Methode.
        /// </summary>
        public double Investor2(double Unternehmenswert_mit_Sanierung)
        {
            return this.AnteilAmUnternehmen * Unternehmenswert_mit_Sanierung - this.EKZInvestor;
        }

    }
}
