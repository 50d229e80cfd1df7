/*
 * Prepares the cost items of a property or building for the monthly simulation. CreateSimCosts
 * maps each cost to its definition and skips unknown ids. It wraps the price distribution and
 * inflation in a SimCost whose index equals its position in all, and returns EmptySimCosts when
 * nothing remains. The constructor splits the costs into recurrence and payment groups once, so
 * each month only looks up a ready-made array. Per run, CreatePrices draws one price per cost into
 * a recycled array. SimCost.AddPaymentWithInflation later reads its entry from the contract's
 * costprices by that index and scales it by the inflation's GrowthRate.
 */
using Evdavik.Destiny;
using Evdavik.TimeSeries;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    /// <summary>
    /// Thread sicher. Kann von viereren Simulationen gemeinsam verwendet werden
    /// </summary>
    public class SimCosts
    {
        /// <summary>
        /// All known costs in input order. Position i holds the SimCost whose indexinprices is i.
        /// </summary>
        public readonly SimCost[] all;
        public readonly SimCost[] forwardable; //in norlebex.Immo.Vermietung.Contract.RevenueCalculted dürfen nur die Kosten nachberechnet werden, die im BK TAB der Immobilie vorhanden sind.
        public readonly SimCost[] RecurrenceUniqueAtStart;
        public readonly SimCost[] RecurrenceUniqueAtEnd;
        /// <summary>
        /// These three stay private because the constructor extends them: yearly also holds the
        /// quarterly and monthly costs, and quarterly also holds the monthly ones.
        /// </summary>
        private readonly SimCost[] RecurrenceYearly;
        private readonly SimCost[] RecurrenceMonthly;
        private readonly SimCost[] RecurrenceQuarterly;
        public readonly SimCost[] RecurrenceBankrott;
        public readonly SimCost[] WarmRentBased;
        public readonly SimCost[] ColdRentBased; //Archiv. die Kaltmiete wird immer nur im einzelnen Vertrag gewürfelt! Summe der Kaltmieten als Basis für die Kosten macht keinen Sinn. Wird von CheckImmoobject und Kosten-Works auch abgefragt.
        public readonly bool bAny;
        public readonly bool bforwardable;
        public readonly bool bRecurrenceUniqueAtStart;
        public readonly bool bRecurrenceUniqueAtEnd;
        public readonly bool bRecurrenceYearly;
        public readonly bool bRecurrenceMonthly;
        public readonly bool bRecurrenceQuarterly;
        public readonly bool bRecurrenceBankrott;
        public readonly bool bWarmRentBased;
        public readonly bool bColdRentBased;
        private readonly RecyclingFactory<double[]> costprices;

        /// <summary>
        /// Costs without a definition for their cid are skipped. list.Count at insertion becomes
        /// the index into the drawn price array. These costs get frommonth and tomonth 0, so
        /// IsValid accepts every month.
        /// </summary>
        public static SimCosts CreateSimCosts(IEnumerable<Cost> Costs, SimCostDefinitions def, InflationInventar ii)
        {
            var list = new List<SimCost>();
            foreach (var x in Costs)
            {
                var cd = def.ByCID(x.cid);
                if (cd != null)
                {
                    // The price distribution passes through Minimum with 0, Factorize with the
                    // definition's faktor and Round with 4. The inflation comes from the
                    // definition's Inflation name with factor 1, and is null for an empty name.
                    list.Add(new SimCost(cd,
                                         list.Count, x.cid,
                                         SDistribution.Round(SDistribution.Factorize(SDistribution.Minimum(x.price.CreateDistribution(), 0), cd.faktor), 4),
                                         cd.PaymentFlag,
                                         cd.recurrence,
                                         cd.ClaimedForwardable,
                                         ii.Create(cd.Inflation, 1),
                                         0,0
                                         ));
                }
            }
            return CreateSimCosts(list);
        }

        /// <summary>
        /// Same mapping for building costs, except that forwardable is fixed at 0 and the active
        /// window comes from the cost's from and tomonth.
        /// </summary>
        public static SimCosts CreateSimCosts(IEnumerable<BuildingCost> Costs, SimCostDefinitions def, InflationInventar ii)
        {

            var list = new List<SimCost>();
            foreach (var x in Costs)
            {
                var cd = def.ByCID(x.cid);
                if (cd != null)
                {
                    list.Add(new SimCost(cd,
                                         list.Count, x.cid,
                                         SDistribution.Round(SDistribution.Factorize(SDistribution.Minimum(x.price.CreateDistribution(), 0), cd.faktor), 4),
                                         cd.PaymentFlag,
                                         cd.recurrence,
                                         0, //BuildingCosts können nicht forwardable sein
                                         ii.Create(cd.Inflation, 1),
                                         x.from,x.tomonth
                                         ));
                }
            }
            return CreateSimCosts(list);
        }
        private static SimCosts CreateSimCosts(List<SimCost> list)
        {
            // An empty list gets EmptySimCosts, whose overrides return shared empty arrays without
            // drawing.
            if (list.Count == 0) return new EmptySimCosts(list);
            return new SimCosts(list);
        }

        protected internal SimCosts(List<SimCost> list)
        {

            this.all = list.ToArray();
            forwardable = all.Where(x => x.forwardable > 0).ToArray();
            RecurrenceUniqueAtStart = all.Where(x => x.recurrence == Recurrence.UniqueAtStart).ToArray();
            RecurrenceUniqueAtEnd = all.Where(x => x.recurrence == Recurrence.UniqueAtEnd).ToArray();
            RecurrenceYearly = all.Where(x => x.recurrence == Recurrence.yearly).ToArray();
            RecurrenceMonthly = all.Where(x => x.recurrence == Recurrence.monthly).ToArray();
            RecurrenceQuarterly= all.Where(x => x.recurrence == Recurrence.quarterly).ToArray();
            RecurrenceBankrott = all.Where(x => x.recurrence == Recurrence.Bankrott).ToArray();
            WarmRentBased = all.Where(x => x.PaymentFlag == PaymentFlag.MultiplyWarmRent).ToArray();
            ColdRentBased = all.Where(x => x.PaymentFlag == PaymentFlag.MultiplyColdRent).ToArray();
            // The flags are computed before the arrays are merged below, so bRecurrenceYearly is
            // true only when some cost is itself yearly.
            bAny = all.Length != 0;
            bforwardable = forwardable.Length != 0;
            bRecurrenceUniqueAtStart = RecurrenceUniqueAtStart.Length != 0;
            bRecurrenceUniqueAtEnd = RecurrenceUniqueAtEnd.Length != 0;
            bRecurrenceYearly = RecurrenceYearly.Length != 0;
            bRecurrenceMonthly = RecurrenceMonthly.Length != 0;
            bRecurrenceQuarterly = RecurrenceQuarterly.Length != 0;
            bRecurrenceBankrott = RecurrenceBankrott.Length != 0;
            bWarmRentBased = WarmRentBased.Length != 0;
            bColdRentBased = ColdRentBased.Length != 0;

            //if yearly  => add quarterly and monthly
            if (bRecurrenceYearly)
            {
                // Union keeps each SimCost once. The groups do not overlap, since each cost has
                // exactly one recurrence.
                RecurrenceYearly = RecurrenceYearly.Union(RecurrenceQuarterly).Union(RecurrenceMonthly).ToArray();
            }

            //if quarterly  => add montly
            if (bRecurrenceQuarterly)
            {
                RecurrenceQuarterly = RecurrenceQuarterly.Union(RecurrenceMonthly).ToArray();
            }

            // Each price array has all.Length entries, so it can be indexed by indexinprices.
            costprices = new RecyclingFactory<double[]>(() => new double[all.Length]);
        }

        /// <summary>
        /// Draws one price per cost under the distribution's lock, in the order of all, so ret[i]
        /// belongs to all[i].
        /// </summary>
        public virtual double[] CreatePrices()
        {
            var ret = costprices.Create();
            for (int i = 0; i < all.Length; i++)
            {
                ret[i] = all[i].price.DrawLocked();
            }
            return ret;
        }

        public virtual void ClearLoop()
        {
            costprices.Clear();
        }

        /// <summary>
        /// Adds each cost in the given array to the month, using the contract's drawn prices.
        /// </summary>
        public virtual void CreatePayments(SimCost[] r, Contract c, ContractMonth cm)
        {
            for (int i = 0; i < r.Length; i++)
            {
                r[i].AddPaymentWithInflation(c, cm);
            }
        }
        /// <summary>
        /// Kosten die in einem Monat entstehen
        /// </summary>
        /// <param name="m">0-basiert</param>
        /// <returns></returns>
        public virtual SimCost[] CostsInMonth(int m)
        {
            // Months 0, 12 and 24 return the yearly plus quarterly plus monthly costs, months 3, 6
            // and 9 return the quarterly plus monthly ones, and other months return the monthly
            // ones. Without yearly costs, month 12 falls through to the quarterly check; without
            // monthly costs, months such as 1 or 5 return the empty array. Unique and Bankrott
            // costs are never returned here.
            if (bRecurrenceYearly && m % 12 == 0) return RecurrenceYearly;
            if (bRecurrenceQuarterly && m % 3 == 0) return RecurrenceQuarterly;
            if (bRecurrenceMonthly) return RecurrenceMonthly;
            return emptycost;
        }
        /// <summary>
        /// A single shared empty array that is never filled, so callers can loop over the result
        /// without a null check.
        /// </summary>
        protected static SimCost[] emptycost = new SimCost[0];
    }
    /// <summary>
    /// Thread sicher. Kann von viereren Simulationen gemeinsam verwendet werden
    /// </summary>
    public class EmptySimCosts : SimCosts
    {
        protected internal EmptySimCosts(List<SimCost> list) : base(list)
        {
        }
        private static double[] emptyprices = new double[0];

        /// <summary>
        /// Returns one shared empty array instead of a recycled one, since there is nothing to
        /// draw.
        /// </summary>
        public override double[] CreatePrices()
        {
            return emptyprices;
        }

        public override void ClearLoop()
        {
        }

        public override SimCost[] CostsInMonth(int m)
        {
            return emptycost;
        }

    }
    [DebuggerDisplay("{cid}")]
    public class SimCost
    {
        /// <summary>
        /// Position of this cost in SimCosts.all and in every price array drawn from it.
        /// </summary>
        readonly int indexinprices;
        public readonly SimCostDef def;
        public readonly string cid;
        public readonly IDistribution price;
        /// <summary>
        /// bei Konstruktion muss irgend ein Wert gesetzt sein
        /// </summary>
        public readonly PaymentFlag PaymentFlag;
        public readonly Recurrence recurrence;
        /// <summary>
        /// Only costs with a value above 0 go into SimCosts.forwardable.
        /// </summary>
        public readonly double forwardable;
        public readonly ImmoInflation inflation;
        public readonly int frommonth;
        public readonly int tomonth;

        public SimCost(SimCostDef def, 
                        int indexinprices,
                        string cid,
                        IDistribution price, 
                        PaymentFlag flag, 
                        Recurrence recurrence, 
                        double forwardable,
                        ImmoInflation inflation,
                        int frommonth,
                        int tomonth)
        {
            this.def = def;
            this.indexinprices = indexinprices;
            this.cid = cid;
            this.price = price;
            this.PaymentFlag = flag;
            this.recurrence  = recurrence;
            this.forwardable = forwardable;
            this.inflation = inflation;
            this.frommonth = frommonth;
            this.tomonth = tomonth;
        }
        /// <summary>
        /// validate period
        /// </summary>
        /// <param name="month">0-based</param>
        /// <returns></returns>
        public bool IsValid(int month)
        {
            // Both bounds being 0 means there is no window. Otherwise the bounds are inclusive: a
            // window from 3 to 5 accepts months 3, 4 and 5 and rejects 2 and 6.
            if (frommonth == 0 && tomonth == 0) return true;
            if (month < frommonth) return false; //  before vcostactiv.from
            if (month > tomonth) return false; //  after   vcostactiv.to
            return true;
        }

        public double DrawPaymentWithInflation()
        {
            // Draws a new price instead of using the contract's drawn one. With price 100 and
            // GrowthRate 1.05 the result is 105; without inflation it is the bare price.
            return inflation == null ? price.DrawLocked() : price.DrawLocked() * (inflation.GrowthRate);
        }

        public void AddPaymentWithInflation(Contract c, ContractMonth cm)
        {
            // Uses the price drawn earlier for the contract at this cost's index, so the
            // contract's costprices must come from the same SimCosts.
            cm.AddPayment(inflation == null ? c.costprices[indexinprices] : c.costprices[indexinprices] * (inflation.GrowthRate), def);
        }

    }
}
