/*
 * Same period data as KreditInterval, but with the rate already resolved to a risk factor;
 * instances come from KreditInterval.CreateThreadedInterval.
 */
namespace norlebex.KreditSpiegel
{
    using System;

    using Evdavik.TimeSeries;

    public class KreditIntervalThread
    {
        public readonly DateTime anfang;
        public readonly double lengthInYears;

        /// <summary>
        /// restschuld in Kreditwährung
        /// </summary>
        public readonly double restschuldNative;

        public readonly int year;
        public readonly IRisikofaktor zins;

        public KreditIntervalThread(DateTime anfang, int year, double restschuldNative, double lengthInYears, IRisikofaktor zins)
        {
            this.anfang = anfang;
            this.year = year;
            this.restschuldNative = restschuldNative;
            this.lengthInYears = lengthInYears;
            this.zins = zins;
        }

        public double ZinsaufwandNative()
        {
            // Multiplies the period length in years, the stored factor's rate for year and the
            // remaining debt in the credit currency.
            return this.lengthInYears * this.zins[this.year] * this.restschuldNative;
        }
    }
}
