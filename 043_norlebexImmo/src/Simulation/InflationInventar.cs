/*
 * Builds and caches the inflation series used by the simulation. InflationInventar.Create turns a
 * name or numeric text plus a factor into an ImmoInflation. A repeated name and factor returns the
 * cached instance, so every caller with that pair shares and advances the same object. Each
 * ImmoInflation advances one year per Step, keeping that year's rate in CurrentValue and the
 * compounded product in GrowthRate. PrototypeRentInflationList groups several series, caches their
 * combined products once per UpdateStep, and its Validate checks that all series stand at the
 * expected year.
 */
using BaseData;
using Evdavik.Destiny;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using Evdavik.TimeSeries;

namespace norlebex.Immo.Simulation
{
    public class InflationInventar
    {
        /// <summary>
        /// Cache keyed by name, compared ignoring case, and by exact factor.
        /// </summary>
        Dictionary<InflationKey, ImmoInflation> dict;
        IFaktoreninventar m_fi;
        public InflationInventar(IFaktoreninventar fi)
        {
            dict = new Dictionary<InflationKey, ImmoInflation>(new InflationKeyComparer());
            m_fi = fi;
        }
        public IEnumerable<ImmoInflation> All
        {
            get { return dict.Values; }
        }
        /// <summary>
        /// Null or empty names yield null and are not cached. A name known to the factor inventory
        /// becomes a risk-factor series. Otherwise the text is parsed as a number in the current
        /// culture and used as a constant rate, and anything else throws.
        /// </summary>
        public ImmoInflation Create(string s,double factor)
        {
            if (string.IsNullOrEmpty(s)) return null;
            var key = new InflationKey { key=s,factor=factor };
            ImmoInflation i;
            if (dict.TryGetValue(key, out i))
                return i;

            double x;
            if (m_fi != null && m_fi.ContainsKey(s))
            {
                var rf = m_fi[s];
                if (rf == null) throw new InvalidOperationException();
                // Factors 1 and 0 get their own classes. Factor 1 reads the risk factor unchanged,
                // factor 0 yields a CumInflation over Constant.Zero, and any other factor scales
                // each yearly value.
                if (factor == 1)
                {
                    i = new RFInflation1(rf);
                }
                else if (factor == 0)
                {
                    i = new CumInflation(Constant.Zero);
                }
                else {
                    i = new RFInflation(rf, factor);
                }
                dict.Add(key, i);
                return i;
            }
            else if (double.TryParse(s, NumberStyles.Number, NumberFormatInfo.CurrentInfo, out x))
            {
                i = new CumInflation(SDistribution.Factorize(new Constant(x), factor));
                dict.Add(key, i);
                return i;
            }
            else
                throw new InvalidOperationException(string.Format("Inflation {0} cannot be understood", s));
        }

        class InflationKey
        {
            public string key;
            public double factor;
        }
        class InflationKeyComparer : IEqualityComparer<InflationKey>
        {

            public bool Equals(InflationKey x, InflationKey y)
            {
                return string.Equals(x.key, y.key, StringComparison.OrdinalIgnoreCase) && x.factor == y.factor;
            }

            /// <summary>
            /// Uses the same case-insensitive comparer as Equals, so keys that differ only in case
            /// land in the same bucket. A null key hashes like an empty string.
            /// </summary>
            public int GetHashCode(InflationKey obj)
            {
                return StringComparer.OrdinalIgnoreCase.GetHashCode(obj.key ?? string.Empty) ^ obj.factor.GetHashCode();
            }
        }
    }

    /// <summary>
    /// GrowthRate starts at 1 after Reset and is multiplied by (1 + CurrentValue) on each Step:
    /// rates 0.02 then 0.03 give 1.02 then 1.0506.
    /// </summary>
    public abstract class ImmoInflation
    {
        public int year { get; protected set; }
        public double CurrentValue { get; protected set; }
        public double GrowthRate { get; protected set; }
        /// <summary>
        /// Returns to year 0 with no rate and neutral growth. The constructors of all shown
        /// subclasses call it.
        /// </summary>
        public void Reset()
        {
            year = 0;
            this.CurrentValue = 0;
            this.GrowthRate = 1;
        }

        public abstract void Step();
    }
    public class RFInflation1 : ImmoInflation
    {
        internal readonly IRisikofaktor rf;
        public RFInflation1(IRisikofaktor rf)
        {
            if (rf == null) throw new ArgumentNullException();
            this.rf = rf;
            Reset();
        }
        public override void Step()
        {
            // Reads the value for the current year and then advances year, so the first Step uses
            // index 0.
            CurrentValue = rf[year++];
            GrowthRate *= 1 + CurrentValue;
        }
    }

    public class RFInflation : ImmoInflation
    {
        internal readonly IRisikofaktor rf;
        double m_factor;
        public RFInflation(IRisikofaktor rf, double factor)
        {
            if (rf == null) throw new ArgumentNullException();
            this.rf = rf;
            this.m_factor = factor;
            Reset();
        }
        public override void Step()
        {
            // Works like RFInflation1, but each yearly value is multiplied by the factor before
            // compounding.
            CurrentValue = rf[year++]*m_factor;
            GrowthRate *= 1 + CurrentValue;
        }
    }
    public class CumInflation : ImmoInflation
    {
        internal readonly IDistribution inflation;
        public CumInflation(IDistribution inflation)
        {
            if (inflation == null) throw new ArgumentNullException();
            this.inflation = inflation;
            Reset();
        }

        public override void Step()
        {
            // Draws a fresh rate each year instead of reading a series. Here year only counts
            // steps for Validate.
            CurrentValue = inflation.DrawLocked();
            GrowthRate *= 1 + CurrentValue;
            year++;
        }
    }

    /// <summary>
    /// caches the Linq-version which is not threadsafe
    /// </summary>
    public class PrototypeRentInflationList
    {
        public readonly ImmoInflation[] inflations;

        /// <summary>
        /// Both cached values are 0 until the first UpdateStep. After it, an empty list gives 1.
        /// </summary>
        public double CommonGrowth { get; private set; }
        public double CommonCurrent1 { get; private set; }
        public PrototypeRentInflationList(ImmoInflation[] inflations)
        {
            if (inflations == null) throw new ArgumentNullException();
            // Null entries are rejected here, so the product loops never meet one.
            if (inflations.Where(x => x == null).Any())
                throw new ArgumentNullException();
            this.inflations = inflations;
        }

        private double commonGrowth()
        {
            var inf = 1d;
            for (int i = 0; i < inflations.Length; i++)
            {
                inf = inf * inflations[i].GrowthRate;
            }
            return inf;
        }

        private double commonCurrent1()
        {
            var inf = 1d;
            for (int i = 0; i < inflations.Length; i++)
            {
                // Product of one plus each current rate: rates 0.02 and 0.01 give 1.0302.
                inf = inf * (1 + inflations[i].CurrentValue);
            }
            return inf;
        }

        public void UpdateStep()
        {
            CommonGrowth = commonGrowth();
            CommonCurrent1 = commonCurrent1();
        }
        /// <summary>
        /// Throws when any series has stepped to a different year than the one expected.
        /// </summary>
        public void Validate(int year)
        {
            foreach(var x in inflations)
            {
                if(x.year!=year)
                    throw new InvalidOperationException("invalid year");
            }
        }
    }

}
