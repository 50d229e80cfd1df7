/*
 * Converts a rental roll into shared rent inputs for the simulation. The constructor turns each
 * phase into a SimPrice. It resolves the indexation and market-price inflations through the
 * InflationInventar, so identical series are shared. CreatePriceList then builds a fresh
 * ContractPriceList per contract from these shared parts. UpdateInflation recomputes the combined
 * growth of both lists, which MarketPrice relies on.
 */
using System.Collections.Generic;
using norlebex.Immo.Vermietung;
using Evdavik.Destiny;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    /// <summary>
    /// Gesamtdatenstructur SimRentList -> ContractPriceList -> Array[ContractPrice] -> PriceState[Distribution + Kind] 
    /// </summary>
    public class SimRentList 
    {
        public readonly SimPrice[] prices;
        internal readonly RentScale scale;
        public readonly double InflationThreshold;
        public readonly double InflationAbsolute;
        public readonly int InflationStartMonth;
        public readonly PrototypeRentInflationList inflation; // RentInflation Index - Kaltmiete Indexierung - Staffel
        public readonly PrototypeRentInflationList marketprice; // RentInflation Index
        private readonly bool bRealKosten;
        /// <summary>
        /// A roll without phases is rejected.
        /// </summary>
        public SimRentList(RentalRoll rr,InflationInventar ii, bool bRealKosten)
        {
            if (rr.phases.Count == 0)
                throw new System.InvalidOperationException();
            this.scale = rr.RentScale;
            this.InflationThreshold = rr.InflationThreshold;
            this.InflationAbsolute = rr.InflationAbsolute; 
            this.InflationStartMonth = rr.InflationStartMonth;
            
            this.bRealKosten = bRealKosten;


            var simlist = new List<SimPrice>();

            foreach(var x in rr.phases)
            {
                // Phases with Duration 0 are dropped unless the roll has only one phase, which
                // then gets Duration 1 through Math.Max.
                if (x.Duration > 0 || rr.phases.Count == 1)
                {
                    // The cold-rent distribution passes through Minimum with 0, the phase's Faktor
                    // and Round with 2. A Pauschal phase also gets a flat-charge distribution;
                    // otherwise it is null, which later selects the non-Pauschal price classes.
                    simlist.Add(new SimPrice(System.Math.Max(1, x.Duration),
                                             SDistribution.Round(
                                                         SDistribution.Factorize(SDistribution.Minimum(x.Kaltmiete.CreateDistribution(), 0), x.Faktor),
                                                         2),
                                             x.Pauschale ?
                                                SDistribution.Round(SDistribution.Minimum(x.Pauschalkosten.CreateDistribution(), 0), 2) :
                                                null
                                                ,x.Adaption)
                                             );
                }
            }

            prices = simlist.ToArray();

            // A missing list becomes an empty one, whose combined growth is 1 after UpdateStep.
            // Indexation entries with Faktor 0 or without a name are skipped.
            if (rr.inflations == null)
                inflation = new PrototypeRentInflationList(new ImmoInflation[0]);
            else
                inflation = new PrototypeRentInflationList(
                                                            rr.inflations.Where(x => x.Faktor != 0 && !string.IsNullOrEmpty(x.Inflation))
                                                                         .Select(x => ii.Create(x.Inflation, x.Faktor))
                                                                         .Where(y => y != null)
                                                                         .ToArray()
                                                           );

            // Market-price entries without a name are skipped, and the rest always use factor 1.
            if (rr.marketprices == null)
                marketprice = new PrototypeRentInflationList(new ImmoInflation[0]);
            else
                marketprice = new PrototypeRentInflationList(
                                                            rr.marketprices.Where(x => !string.IsNullOrEmpty(x.Inflation))
                                                                         .Select(x => ii.Create(x.Inflation, 1))
                                                                         .Where(y => y != null)
                                                                         .ToArray()
                                                           );
        }

        /// <summary>
        /// Threadsafe
        /// </summary>
        public ContractPriceList CreatePriceList()
        {
            return new ContractPriceList(prices, inflation, marketprice,InflationThreshold, InflationAbsolute, InflationStartMonth,bRealKosten,scale);
        }

        /// <summary>
        /// Recomputes the cached products from the current state of the series. Values read before
        /// the first call are 0.
        /// </summary>
        public void UpdateInflation()
        {
            inflation.UpdateStep();
            marketprice.UpdateStep();
        }

        /// <summary>
        /// Takes the first phase whose drawn rent is positive, draws its rent again and scales it
        /// by the market growth. A draw of 10 with growth 1.1 gives 11; when no phase qualifies the
        /// result is 0.
        /// </summary>
        public double MarketPrice(int year)
        {
            var p = prices.Where(x => x.Kaltmiete.Draw() > 0).FirstOrDefault();
            if (p != null)
                return p.Kaltmiete.Draw() * marketprice.CommonGrowth;
            return 0d;
        }

        /// <summary>
        /// Works like the overload above, but for WohnRaum it also multiplies by space: 10 at
        /// growth 1.1 over 80 gives 880.
        /// </summary>
        public double MarketPrice(int year, double space)
        {
            var p = prices.Where(x => x.Kaltmiete.Draw() > 0).FirstOrDefault();
            if (p != null)
            {
                var r = p.Kaltmiete.Draw() * marketprice.CommonGrowth;
                if (scale == RentScale.WohnRaum) r *= space;
                return r;
            }
            return 0d;
        }

        public void Validate(int year)
        {
            inflation.Validate(year);
            marketprice.Validate(year);
        }
   
    }
}
