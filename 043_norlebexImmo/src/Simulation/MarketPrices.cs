/*
 * Builds, for every compound of the simulator's buildings, the rent terms that price it from
 * current market rents. Each rent list of the given prototypes becomes one shared XXX entry, keyed
 * by prototype id, or id plus "2" for the second list. Each prototype share of a compound is
 * matched by its type name and becomes a per-unit or per-square-metre term. Update(year) must run
 * before Price is read, because every term reads the shared entry's price, which stays 0 until the
 * first update.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    public class MarketPrices
    {
        XXX[] prototypes;
        public MarketPrices(Simulator sim, IEnumerable<SimPrototype> sp)
        {
            var l=new List<XXX>();
            foreach (var p in sp)
            {
                if (p.Rent != null)
                    l.Add(new XXX(p.Rent, p.id));
                if (p.Rent2!=null)
                    l.Add(new XXX(p.Rent2, p.id+"2"));
            }
            prototypes = l.ToArray();
            // ToDictionary throws ArgumentException on duplicate ids. The lookup below throws
            // KeyNotFoundException for a type name with no rent entry.
            var rl = new Dictionary<string, XXX>(prototypes.ToDictionary(x => x.id));
            var work = new List<MarcetPrice>();
            foreach (Building b in sim.Buildings)
                foreach (Compound co in b.compounds)
                {
                    work.Clear();
                    foreach (var pp in co.prototypes)
                    {
                        var spr = rl[pp.p.prototype.typename];
                        // A share of exactly 1 takes the direct term and a share of 0 adds
                        // nothing. Any other share gets a scaled term, and a scale other than Unit
                        // or Quadratmeter adds nothing.
                        if (spr.scale == RentScale.Unit)
                        {
                            if (pp.share == 1d)
                                work.Add(new DirectPerUnit(spr));
                            else if (pp.share != 0d)
                                work.Add(new PerUnit(1, pp.share, spr));
                        }
                        else if (spr.scale == RentScale.Quadratmeter)
                        {
                            if (pp.share == 1d)
                                work.Add(new DirectPerSpace(spr));
                            else if (pp.share != 0d)
                                work.Add(new PerSpace(pp.share, spr));
                        }
                    }
                    // Each compound gets a fresh array, because work is reused across compounds.
                    co.MarcetPrice = work.ToArray();
                }
        }

        public void Update(int year)
        {
            foreach (var x in prototypes)
                x.Update(year);
        }

        public class XXX
        {
            private readonly SimRentList srl;
            public readonly string id;
            public readonly RentScale scale;
            public double price { get; private set; }
            public XXX(SimRentList srl, string id)
            {
                this.srl = srl;
                this.id = id;
                this.scale = srl.scale;
            }
            public void Update(int year)
            {
                price = srl.MarketPrice(year);
            }

        }

        /// <summary>
        /// share is the fraction of the compound this term prices. Price receives the compound's
        /// space, which only the per-space terms use.
        /// </summary>
        public abstract class MarcetPrice
        {
            public readonly double share;
            protected readonly XXX x;
            public abstract double Price(double spacepercompound);

            public MarcetPrice(double share, XXX x)
            {
                this.x = x;
                this.share = share;
            }
        }

        class PerSpace : MarcetPrice
        {
            public PerSpace(double share, XXX x)
                : base(share, x)
            {
                if (x.scale != RentScale.Quadratmeter)
                    throw new InvalidOperationException();
                if (share == 0d || share == 1d)
                    throw new InvalidOperationException("don't create this class or use DirectPerSpace");
            }
            /// <summary>
            /// Example: a price of 10 per square metre, 80 square metres and share 0.25 give 10 *
            /// 80 * 0.25 = 200.
            /// </summary>
            public override double Price(double spacepercompound)
            {
                return x.price * spacepercompound * share;
            }
        }
        class DirectPerSpace : PerSpace
        {
            /// <summary>
            /// NaN passes the base checks because it compares unequal to both 0 and 1. The stored
            /// share is then NaN, and Price ignores it.
            /// </summary>
            public DirectPerSpace(XXX x): base(double.NaN, x) { }
            public override double Price(double spacepercompound)
            {
                return x.price * spacepercompound;
            }
        }

        class PerUnit : MarcetPrice
        {
            public PerUnit(int UnitCount, double share, XXX x)
                : base(UnitCount * share, x)
            {
                if (x.scale != RentScale.Unit)
                    throw new InvalidOperationException();
                if (share == 0d || share == 1d)
                    throw new InvalidOperationException("use DirectPerUnit, or don't create at all");
            }
            public override double Price(double spacepercompound)
            {
                return x.price * share;
            }
        }
        class DirectPerUnit : PerUnit
        {
            /// <summary>
            /// Base receives -1 and NaN, so the share is NaN and passes the checks. Price returns
            /// the full unit price.
            /// </summary>
            public DirectPerUnit(XXX x): base(-1, double.NaN, x) { }
            public override double Price(double spacepercompound)
            {
                return x.price;
            }
        }
    }
}
