/*
 * Immutable snapshot of one period of a credit: start, year index, remaining debt in the credit
 * currency, length in years, rate definition and the credit's start year. CreateThreadedInterval
 * resolves the rate definition into a risk factor through KZinsHelper, using the given inventory
 * and the start year.
 */
namespace norlebex.KreditSpiegel
{
    using System;

    using norlebex.Divers;
    using norlebex.Risikofaktor;

    using Evdavik.TimeSeries;

    public class KreditInterval
    {
        public readonly DateTime anfang;
        public readonly double lengthInYears;

        /// <summary>
        /// restschuld in Kreditwährung
        /// </summary>
        public readonly double restschuldNative;

        public readonly int year;
        public readonly ZinsDefinition zins;
        public readonly int KreditStartYear;

        public KreditInterval(DateTime anfang, int year, double restschuldNative, double lengthInYears, ZinsDefinition zins, int KreditStartYear)
        {
            this.anfang = anfang;
            this.year = year;
            this.restschuldNative = restschuldNative;
            this.lengthInYears = lengthInYears;
            this.zins = zins;
            this.KreditStartYear = KreditStartYear;
        }

        public KreditIntervalThread CreateThreadedInterval(IFaktoreninventar fi)
        {
            return new KreditIntervalThread(
                this.anfang,
                this.year,
                this.restschuldNative,
                this.lengthInYears,
                KZinsHelper.KreditZins(this.zins, fi, KreditStartYear));
        }

        public override string ToString()
        {
            // Tab characters ({3}) surround the numbers.
            return string.Format(
                "Anfang={4:d} Year={0}, Restschuld in Kreditwährung {3}{1:#,##0.##}{3}, Periodenlänge in Jahren {3}{2:0.####}",
                this.year,
                this.restschuldNative,
                this.lengthInYears,
                (char)9,
                this.anfang);
        }

        public double ZinsaufwandNative(IRisikofaktor zins)
        {
            // Interest is length × rate for the year × remaining debt, e.g. 0.5 × 0.04 × 100000 =
            // 2000; the rate comes from the argument, not from the zins field.
            return this.lengthInYears * zins[this.year] * this.restschuldNative;
        }
    }
}
