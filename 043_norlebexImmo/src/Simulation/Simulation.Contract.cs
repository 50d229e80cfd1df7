/*
 * Models one lease or vacancy of a unit over simulated months. A Contract holds its phases: first
 * term, options, extensions, bankruptcy or vacancy. In each simulation step, ContinueContract
 * first extends the phases to the step's end and may add a bankruptcy, then AddPayments books the
 * step's months. Booking goes through two Iterators, one per rent list, which walk price steps and
 * phases in parallel and write income and costs into the unit's ContractMonths. ContractMonth
 * applies building risk factors and spreads forwardable costs over later months.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    [DebuggerDisplay("Payment:{id.cid}, at:{month}, €:{payment}")]
    public class Payment
    {
        public readonly SimCost id;
        public readonly double forwardable;
        public readonly int formonths; // in Monaten
        private readonly double ff;
        public readonly bool IsForwardable;

        public double payment;

        public Payment(SimCost id)
        {
            this.id = id;
            this.forwardable = id.forwardable;
            ff = forwardable / formonths;
            IsForwardable = forwardable > 0;
        }
    }
    /// <summary>
    /// Pending check of an option. At absolute month Month, AddPayments marks it Done, and adds
    /// Successfull when the booked rent is below the current market price. InternalContinueContract
    /// then reads the first entry.
    /// </summary>
    public class OptionsDecision
    {
        public int optionnr;
        public int Month;
        public OptionsFlag flag;
    }
    [DebuggerDisplay("ContractMonth {month}")]
    public class ContractMonth
    {
        public readonly int month;
        public double IncomeCold;
        public double IncomePauschal;
        public double IncomeReal;
        public double IncomeTotal { get { return IncomeCold + IncomePauschal + IncomeReal; } }
        public double[] expenses;
        public double forwardedexpenses;
        ContractMonths cm;

        public ContractMonth(int month, ContractMonths cm, int expensescount)
        {
            this.month = month;
            this.cm = cm;
            expenses = new double[expensescount];
        }
        /// <summary>
        /// Returns 1 outside a building risk, otherwise 1 minus the active risk's reduction; a
        /// reduction of 0.2 gives 0.8.
        /// </summary>
        public virtual double RiskRentFactor()
        {
            if (!cm.Building.InRisk(month))
                return 1d;
            return 1d - cm.Building.ActiveRisk.RentReduction;
        }
        public virtual double RiskCostFactor()
        {
            if (!cm.Building.InRisk(month))
                return 1d;
            return 1d - cm.Building.ActiveRisk.CostReduction;
        }

        public void Reset()
        {
            IncomeCold = 0d; IncomePauschal = 0d; IncomeReal = 0d;
            for (int i = 0, m = expenses.Length; i < m; i++)
                expenses[i] = 0d;
            forwardedexpenses = 0d;
        }
        public void AddPayment(double payment, SimCostDef def)
        {
            // Example: a payment of 1200 with a cost reduction of 0.25 books 900. With a forward
            // factor of 1/12 over 12 months, 75 goes into forwardedexpenses of this month and of
            // each of the next 11, reached through the growing ContractMonths indexer.
            payment *= RiskCostFactor();
            expenses[def.index] += payment;
            if (def.IsForwardable)
            {
                var fp = payment * def.forwardfaktorpermonth;
                for (int i = 0; i < def.forwardmonths; i++)
                    cm[month + i].forwardedexpenses += fp;
            }
        }
    }
    /// <summary>
    /// Used when the building has no risks, so both factors are 1 without asking the building.
    /// </summary>
    public class ContractMonthNoRisk : ContractMonth
    {
        public ContractMonthNoRisk(int month, ContractMonths cm, int CostCount) : base(month, cm, CostCount) { }
        public override double RiskRentFactor()
        {
            return 1d;
        }
        public override double RiskCostFactor()
        {
            return 1d;
        }
    }
    public sealed class ContractMonths
    {
        /// <summary>
        /// Growth step in months when a month past the array is requested.
        /// </summary>
        const int granularity = 12;
        readonly Unit unit;
        public ContractMonth[] Months;
        int capacity;
        public ContractMonths(Unit unit, int MaxForMonths, int CostCount)
        {
            this.unit = unit;
            this.CostCount = CostCount;
            // One month object per month up to the building's end month. The class is chosen by
            // whether the building has risks at construction time.
            Months = new ContractMonth[unit.compound.Building.endmonth];
            capacity = Months.Length;
            for (int i = 0; i < capacity; i++)
                Months[i] = unit.compound.Building.Risks.Count > 0 ? new ContractMonth(i, this, CostCount) : new ContractMonthNoRisk(i, this, CostCount);
        }
        public Compound Compound { get { return unit.compound; } }
        public Building Building { get { return unit.compound.Building; } }
        int CostCount;
        public ContractMonth this[int index]
        {
            get
            {
                // Grows by at least 12: capacity 120 and index 125 give max(132, 126) = 132.
                // Existing month objects are copied over, so they keep their data and stay the
                // same objects.
                if (index >= capacity)
                {
                    var old = Months;
                    capacity = Math.Max(capacity + granularity, index + 1);
                    Months = new ContractMonth[capacity];
                    Array.Copy(old, Months, old.Length);
                    for (int i = old.Length; i < capacity; i++)
                        Months[i] = unit.compound.Building.Risks.Count > 0 ? new ContractMonth(i, this, CostCount) : new ContractMonthNoRisk(i, this, CostCount);
                }
                return Months[index];
            }
        }
    }
    [DebuggerDisplay("Contract:{contractor}, [{begin}-{ende}]")]
    public sealed class Contract
    {
        /// <summary>
        /// Every value other than created and open has bit 2 set: closed 2, bankrupt 6, cancelled
        /// 10, closeunit 18. The test state &amp; closed in InternalContinueContract therefore
        /// treats all of them as ended, and cancelled | closeunit gives 26.
        /// </summary>
        public enum State
        {
            created,
            open,
            closed,
            bankrupt = 6,
            cancelled = 10,
            closeunit = 18
        }
        /// <summary>
        /// unique properties
        /// </summary>
        public ContractMonths months;
        /// <summary>
        /// Source of the ContractPhase objects for every phase this contract adds.
        /// </summary>
        readonly Recycler rec;
        readonly IntervalList<ContractPhase> phasen;
        private Unit unit;
        public Unit Unit { get { return unit; } }

        public readonly SimPrototype prototype;
        readonly SimCosts costs;
        /// <summary>
        /// One drawn price per cost entry, in the order of costs.all. Drawn again by InitialDraw
        /// and ResetEmpty.
        /// </summary>
        internal readonly double[] costprices;
        internal readonly ContractPriceList rentprices, rentprices2;

        /// <summary>
        /// calculated shortcut. try:-)
        /// </summary>
        public string PrototypeName { get { return prototype != null ? prototype.prototype.typename : string.Empty; } }

        public double space { get; private set; }

        public string contractor { get; private set; }
        int m_begin, m_ende;

        public State state { get; private set; }

        /// <summary>
        /// Options still open. Counted down on each exercised option and set to 0 when one is
        /// declined.
        /// </summary>
        int NumberOfOptions;
        /// <summary>
        /// A month, not a year, in which the bankruptcy starts, or -1 when there is none.
        /// AddExpenses books the bankruptcy costs in it.
        /// </summary>
        int bankruptyear;
        List<OptionsDecision> optionsdecisions;
        int Optionslaufzeit, Vertragslaufzeit;
        int m_kind = -1;

        /// <summary>
        /// One iterator per rent list. Both receive the costs, but only the first books expenses in
        /// AddPayments.
        /// </summary>
        Iterator m_iterator, m_iterator2;

        sealed class Iterator
        {
            /// <summary>
            /// nRent and nContract index the current price step and phase, -1 before the first
            /// booked month. sRent and sContract hold the absolute months at which those started.
            /// </summary>
            int nRent, nContract, sRent, sContract;
            ContractPrice r;
            ContractPhase c;
            readonly Contract contract;
            readonly Recycler rec;

            readonly ContractPriceList rent;
            readonly SimCosts costs;
            public Iterator(Contract contract, ContractPriceList rentprices, SimCosts costs)
            {
                this.contract = contract;
                this.rec = contract.rec;
                this.rent = rentprices;
                this.costs = costs;
            }

            public void Reset(int begin)
            {
                sRent = begin;
                sContract = begin;
                nRent = -1;
                nContract = -1;
                inkassoerfolg = 1;
                r = null;
                c = null;
                smonth = begin;
            }
            /// <summary>
            /// Collection rate applied to rent. It is 1 until a bankruptcy phase sets it from the
            /// prototype's Inkassoerfolg.
            /// </summary>
            double inkassoerfolg = 1;

            int smonth;

            internal void AddIncome(int month)
            {
                // Giro jedes Mietmonat holen, kann null sein bei mehr Monaten als Preisen
                smonth++;
                ContractMonth work;
                // A new price step is due when none is active yet or the month has reached the end
                // of the current one. Past the last step, the last price stays and is only
                // adapted.
                var newrent = (nRent < 0) || (month >= (sRent + rent.prices[nRent].Duration));
                if (newrent)
                {
                    if (nRent >= 0)
                        sRent += r.Duration;
                    if (nRent + 1 < rent.prices.Length)
                    {
                        r = rent.prices[++nRent];
                        r.Draw(contract.space);
                        rent.inflations.StartInflation(r.Adaption, month, r);
                        r.Inflate(rent.inflations.CurrentMarketIndex);
                        // no market adaption here: used marketprice = pricerise * calculated price
                    }
                    else
                        rent.inflations.PriceAdaption(month, r);
                }
                else
                    rent.inflations.PriceAdaption(month, r);

                // Phases advance the same way. Once the last phase is reached, c stays on it, so
                // months beyond the phases keep its kind.
                if ((nContract < 0) || month >= (sContract + contract.phasen[nContract].months))
                {
                    if (nContract >= 0)
                        sContract += c.months;
                    if (c != contract.phasen.Last)
                    {
                        try
                        {
                            c = contract.phasen[++nContract];
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                    }
                    // When the phase changes to an extension without a new price step, the current
                    // step is drawn again and its inflation restarted. A step that began this
                    // month was already drawn above.
                    if (!newrent && c.option == cphase.verlaengerung) // Bei Mietverlängerung neue Marktmiete holen, auf Instant Miete holen wird nicht abgewartet
                    {
                        // no market adaption here
                        r.Draw(contract.space);
                        rent.inflations.StartInflation(r.Adaption, month, r);
                    }
                    else
                        if (c.option == cphase.bankrott)
                    {
                        // The collection rate is read once on entering bankruptcy; later months
                        // reuse the stored value.
                        inkassoerfolg = contract.prototype.prototype.Inkassoerfolg;
                        r.Inflate(inkassoerfolg);
                    }
                }
                // A price adaption or a new price step sets the full rent again, so the collection
                // rate is applied again in every month of the bankruptcy.
                if (c.option == cphase.bankrott)
                    r.Inflate(inkassoerfolg);
                // Books the price into this month. With RealKosten the tenant also pays the
                // month's forwarded costs, reduced by the collection rate and the rent risk
                // factor. AddPayments books expenses first, so the month's own forwarded share is
                // included.
                work = contract.months[month];
                r.CreatePayment(work, rec);
                if (r.RealKosten)
                    work.IncomeReal += work.forwardedexpenses * inkassoerfolg * work.RiskRentFactor();
            }

            /// <summary>
            /// The contract's own rent for months not booked yet: the cold rent, with warm also the
            /// flat charges, of the first paid price step from the current one on that starts before end.
            /// </summary>
            internal double RentAhead(int end, bool warm)
            {
                // Starts at the current step, so AddIncome must have run first; a null rent list
                // gives 0. Example: a rent-free step followed by one with cold rent 500 that
                // starts before end returns 500 times the collection rate.
                for (int k = nRent, s = sRent; rent != null && k < rent.prices.Length && s < end; s += rent.prices[k++].Duration)
                {
                    var p = rent.prices[k] as ContractPricePauschal;
                    var amount = rent.prices[k].Kaltmiete + (warm && p != null ? p.Pauschalkosten : 0d);
                    if (amount > 0d)
                        return amount * inkassoerfolg;
                }
                return 0d;
            }

            internal void AddExpenses(int month)
            {
                // Giro nach den Zahlungen mit periodischen oder einmaligen Ausgaben: Einmalige nur an bestimmten Monaten
                if (costs != null)
                {
                    var work = contract.months[month];
                    // Costs are booked as follows: one-off start costs only in the first month,
                    // periodic costs by month offset from begin, bankruptcy costs in the
                    // bankruptcy month, and end costs in the last month, ende - 1.
                    if (costs.bRecurrenceUniqueAtStart && month == contract.begin)
                        costs.CreatePayments(costs.RecurrenceUniqueAtStart, contract, work);
                    var cmonth = month - contract.begin;
                    if (costs.bAny)
                        costs.CreatePayments(costs.CostsInMonth(cmonth), contract, work);
                    if (costs.bRecurrenceBankrott && month == contract.bankruptyear)
                        costs.CreatePayments(costs.RecurrenceBankrott, contract, work);
                    if (costs.bRecurrenceUniqueAtEnd && month == (contract.ende - 1))
                        costs.CreatePayments(costs.RecurrenceUniqueAtEnd, contract, work);
                }
            }
        }
        Contract()
        {
            bankruptyear = -1;
            // Phases are measured by ContractPhase._Months_, so the list can find the phase
            // covering a month offset.
            phasen = new IntervalList<ContractPhase>(ContractPhase._Months_, 360, 12);
            state = State.created;
            optionsdecisions = new List<OptionsDecision>();
        }
        /// <summary>
        /// Rental contract. Cost prices, rent price lists and the kind index come from the
        /// prototype. A missing Rent or Rent2 leaves that list null, and AddPayments then skips its
        /// iterator.
        /// </summary>
        public Contract(SimPrototype sp, Recycler rec, StringIndex kou)
            : this()
        {
            this.rec = rec;
            this.prototype = sp;
            this.costs = sp.Costs;
            costprices = sp.Costs.CreatePrices();
            m_kind = kou.SafeIndexOf(sp.prototype.Nutzungsart.kind);
            if (sp.Rent != null)
                rentprices = sp.Rent.CreatePriceList();
            if (sp.Rent2 != null)
                rentprices2 = sp.Rent2.CreatePriceList();
            m_iterator = new Iterator(this, rentprices, costs);
            m_iterator2 = new Iterator(this, rentprices2, costs);
        }
        /// <summary>
        /// Vacancy contract: no prototype and no rent, only the given vacancy costs, so AddPayments
        /// books costs alone.
        /// </summary>
        public Contract(SimCosts leerstandskosten, Recycler rec)
            : this()
        {
            this.rec = rec;
            this.prototype = null;
            m_kind = -1;
            this.costs = leerstandskosten;
            costprices = leerstandskosten.CreatePrices();
            rentprices = null;
            rentprices2 = null;
            m_iterator = new Iterator(this, rentprices, costs);
            m_iterator2 = new Iterator(this, rentprices2, costs);
        }
        public void CutAt(int month)
        {
            // Example: begin 0, phases of 60 and 36 months, CutAt(70). The first phase ends at 60
            // < 70; the second is shortened to 10 months and any later ones are removed, so ende
            // becomes 70. A month beyond all phases shortens none but still sets ende.
            int imon = begin;
            for (int n = 0; n < phasen.Count; n++)
            {
                if (month <= (imon + phasen[n].months))
                {
                    phasen[n].Reset(month - imon, phasen[n].option);
                    phasen.RemoveRange(n + 1, phasen.Count - n - 1);
                    break;
                }
                imon += phasen[n].months;
            }
            m_ende = month;
        }
        void Reset()
        {
            bankruptyear = -1;
            phasen.Clear();
            optionsdecisions.Clear();
            state = State.created;
        }
        public void Reset(int begin, DraftContract draft, double space, Unit unit)
        {
            Reset();
            months = unit.months;
            this.unit = unit;
            m_begin = begin;
            // ende starts at begin and grows only through AddPhase, so a freshly reset contract
            // has no length until ContinueContract adds its first phase.
            m_ende = begin;
            contractor = draft.contractor;
            this.space = space;
            NumberOfOptions = draft.Optionsanzahl;
            Optionslaufzeit = draft.Optionslaufzeit;
            Vertragslaufzeit = draft.Vertragslaufzeit;
            m_iterator.Reset(begin);
            m_iterator2.Reset(begin);
        }
        /// <summary>
        /// called once
        /// </summary>
        public void InitialDraw()
        {
            if (rentprices != null)
                rentprices.Draw(space);
            if (rentprices2 != null)
                rentprices2.Draw(space);
            // Costs flagged MultiplySpace are per square metre, so 2.5 at 80 square metres gives
            // 200.
            for (int i = 0, m = costprices.Length; i < m; i++)
            {
                costprices[i] = costs.all[i].price.DrawLocked();
                if (prototype.Costs.all[i].PaymentFlag == PaymentFlag.MultiplySpace)
                    costprices[i] *= space;
            }

        }
        public void ResetEmpty(int begin, int UpToMonth, double space, Unit unit)
        {
            Reset();
            months = unit.months;
            m_begin = begin;
            m_ende = begin;
            this.unit = unit;
            this.contractor = string.Empty;
            this.space = space;
            NumberOfOptions = 0;
            for (int i = 0, m = costprices.Length; i < m; i++)
            {
                costprices[i] = costs.all[i].price.DrawLocked();
                if (costs.all[i].PaymentFlag == PaymentFlag.MultiplySpace)
                    costprices[i] *= space;
            }
            // A single vacancy phase up to UpToMonth. The closed state means
            // InternalContinueContract never extends it or draws again.
            AddPhase(rec.phases.Create().Reset(UpToMonth - begin, cphase.empty));
            state = State.closed;
        }
        /// <summary>
        /// Also true when there are no phases, since All holds on an empty sequence.
        /// </summary>
        public bool IsEmpty { get { return phasen.All(x => x.option == cphase.empty); } }

        /// <summary>
        /// must not be called directly
        /// </summary>
        /// <param name="phase"></param>
        private void AddPhase(ContractPhase phase)
        {
            phasen.Add(phase);
            // ende moves by the added phase's length, keeping ende equal to begin plus the phase
            // lengths until CutAt sets it directly.
            m_ende += phase.months;
        }
        public System.Collections.Generic.IList<ContractPhase> Phasen_ { get { return phasen.AsReadOnly(); } }
        public int ende { get { return m_ende; } }
        public int begin { get { return m_begin; } }
        public int dauer { get { return m_ende - m_begin; } }
        public static int _Dauer_(Contract c) { return c.dauer; }
        /// <summary>
        /// Sums the phase lengths, whereas dauer uses ende.
        /// </summary>
        public int pdauer { get { return phasen.Sum(x => x.months); } }

        public KindOfUse KindOfUse
        {
            get
            {
                if (prototype.prototype.Nutzungsart == null)
                    throw new InvalidOperationException("Nutzungsart nicht angegeben");
                return prototype.prototype.Nutzungsart;
            }
        }
        public int Kind
        {
            get { return m_kind; }
        }

        public double MarketPrice(int year)
        {
            if (prototype.Rent == null)
                return 0d;
            // Uses only the first rent list, scaled by the contract's space.
            return space * prototype.Rent.MarketPrice(year);
        }
        /// <summary>
        /// Integer division, so month 25 gives year 2.
        /// </summary>
        public int startyear { get { return m_begin / 12; } }

        /// <summary>
        /// Turns rent-based cost entries from factors into amounts, so it must run after income is
        /// booked for these months; costs of one class share one entry, which is turned once.
        /// </summary>
        void ModifyIncomeBasedExpenses(int frommonth, int tomonth)
        {
            // The lookahead stops at the contract's end or at tomonth, whichever comes first.
            var end = Math.Min(ende, tomonth);
            for (int i = frommonth; i < tomonth; i++)
            {
                if (costs.bColdRentBased)
                    foreach (var def in costs.ColdRentBased.Select(x => x.def).Distinct())
                    {
                        double coldrent = 0d;
                        // Looks ahead for the first month with non-zero rent, so a rent-free start
                        // is charged on the first rent that is paid; the months from tomonth on are
                        // not booked yet, so for them the contract's own rent is taken; if none is
                        // found before ende the cost becomes 0.
                        for (int meshoch = i; meshoch < end && coldrent == 0d; meshoch++)   // finde die erste nicht leere Miete auf nicht leerstehende Monate
                            coldrent += months[meshoch].IncomeCold;
                        if (coldrent == 0d && end < ende)
                            coldrent = m_iterator.RentAhead(ende, false) + m_iterator2.RentAhead(ende, false);
                        // Example: a factor of 0.03 in a month whose rent is 0, followed by a
                        // month with cold rent 1000, becomes 30.
                        months[i].expenses[def.index] *= coldrent;
                    }
                if (costs.bWarmRentBased)
                    foreach (var def in costs.WarmRentBased.Select(x => x.def).Distinct())
                    {
                        double warmrent = 0d;
                        for (int meshoch = i; meshoch < end && warmrent == 0d; meshoch++)   // finde die erste nicht leere Miete auf nicht leerstehende Monate
                            warmrent += months[meshoch].IncomeTotal;
                        if (warmrent == 0d && end < ende)
                            warmrent = m_iterator.RentAhead(ende, true) + m_iterator2.RentAhead(ende, true);
                        months[i].expenses[def.index] *= warmrent;
                    }
            }
        }
        /// <summary>
        /// add payments to contractors in ContractMonths
        /// </summary>
        /// <param name="frommonth"></param>
        /// <param name="tomonth"></param>
        public void AddPayments(int frommonth, int tomonth)
        {
            if (phasen.Count == 0) // dann sind wir zu weit in der Zukunft
                return;
            // Clears the months before booking, so rebooking the same range does not add up
            // twice; the shares this contract forwarded into them from its months before
            // frommonth stay, and the months after tomonth that this range's shares reach (a
            // yearly share reaches 12 months) are cleared of a former run's shares first.
            for (int i = frommonth; i < tomonth; i++)
            {
                var forwarded = frommonth > begin ? months[i].forwardedexpenses : 0d;
                months[i].Reset();
                months[i].forwardedexpenses = forwarded;
            }
            for (int i = tomonth; i < tomonth + 12; i++)
                months[i].forwardedexpenses = 0d;
            // Expenses go first in each month so that AddIncome sees the month's own forwarded
            // share.
            for (int i = frommonth; i < tomonth; i++)
            {
                if (costs != null)
                    m_iterator.AddExpenses(i);
                if (rentprices != null)
                    m_iterator.AddIncome(i);
                if (rentprices2 != null)
                    m_iterator2.AddIncome(i);
                if (rentprices != null && optionsdecisions.Count > 0)
                {
                    for (int j = 0; j < optionsdecisions.Count; j++)
                    {
                        // Decisions are appended in rising month order, so the scan stops at the
                        // first one past the range.
                        if (optionsdecisions[j].Month >= tomonth)
                            break;
                        if (optionsdecisions[j].Month == i)
                        {
                            optionsdecisions[j].flag = OptionsFlag.Done;
                            // The decision month's total booked rent is compared with the first
                            // price of each rent list on the current market. A lower booked rent
                            // marks the decision Successfull, which later forces the option to be
                            // exercised.
                            var rent = months[i].IncomeTotal;
                            var market = 0d;
                            if (rentprices != null)
                                market += rentprices.InitialPriceOnCurrentMarket();
                            if (rentprices2 != null)
                                market += rentprices2.InitialPriceOnCurrentMarket();
                            if (rent < market)
                                optionsdecisions[j].flag |= OptionsFlag.Successfull;
                        }
                    }
                }
            }
            ModifyIncomeBasedExpenses(frommonth, tomonth);
        }
        bool InternalContinueContract(ContractStep trm)
        {
            // forward and check conditions: minimum not met
            if (ende >= trm.StepEnd)
                return true;
            if (state == State.created)
            {
                InitialDraw();
                // Example: ende 100, Vertragslaufzeit 60 and FinalEnd 150 without OpenEnd give 160
                // >= 150, so the contract is cancelled and the unit closed before any phase is
                // added.
                if (ende + Vertragslaufzeit >= trm.FinalEnd && !trm.OpenEnd) // would not reach minimum timespan
                {
                    state = State.cancelled | State.closeunit;
                    return false;
                }
                // append first fixed phase
                AddPhase(rec.phases.Create().Reset(Vertragslaufzeit, cphase.erstvermietung));
                // The contract is open from here. If options exist, the first option check is set
                // 12 months before the first term ends but not before begin, e.g. month 48 for a
                // 60-month term from month 0.
                state = State.open;

                // add next option
                if (NumberOfOptions > 0)
                    optionsdecisions.Add(new OptionsDecision { optionnr = NumberOfOptions, Month = Math.Max(begin, ende - 12) });// after the first fixed phase, 1 year before end
            }
            // check again
            if (ende >= trm.StepEnd)
                return true;
            if (NumberOfOptions > 0)
            {
                // decide if and where to extend at first
                if (ende + Optionslaufzeit >= trm.FinalEnd && !trm.OpenEnd) // would not reach minimum timespan
                {
                    state = State.closeunit; // open and options cut because of minimum timespan zone reached up to this position => cut this contract
                    return true; // but it is possible to draw and establish a new contract with the rest
                }
                // The option is exercised when the pending check found the rent below market, or
                // otherwise by the prototype's option probability. At most one option is decided
                // per call.
                var decision = (optionsdecisions[0].flag & (OptionsFlag.Done | OptionsFlag.Successfull)) == (OptionsFlag.Done | OptionsFlag.Successfull);
                optionsdecisions.RemoveAt(0);
                if (decision || prototype.Optionswahrscheinlichkeit.Invoke())
                {
                    AddPhase(rec.phases.Create().Reset(Optionslaufzeit, cphase.option));// add phase option
                    if (--NumberOfOptions > 0)// add next option
                        optionsdecisions.Add(new OptionsDecision { optionnr = NumberOfOptions, Month = ende - Math.Min(Optionslaufzeit, 12) });
                }
                else
                    NumberOfOptions = 0;// exit options loop if not extended again
            }
            // now: extend "normal" contract until it is closed
            while (ende < trm.StepEnd && (state & State.closed) == 0)
            {
                // Extensions are drawn in months until the step end is reached. A draw of 0 or
                // less closes the contract, and state & closed then ends the loop.
                int verlaenderung = (int)prototype.Verlängerungswahrscheinlichkeit.Draw();
                if (verlaenderung <= 0) // zero means not to extend but close
                    state = State.closed;
                else
                {
                    if (ende + verlaenderung >= trm.FinalEnd && !trm.OpenEnd) // would not reach minimum timespan
                    {
                        state = State.closeunit; // open and options cut because of minimum timespan zone reached up to this position => cut this contract
                        return true; // but it is possible to draw and establish a new contract with the rest
                    }
                    AddPhase(rec.phases.Create().Reset(verlaenderung, cphase.verlaengerung)); // verlängern
                }
            }
            return true;
        }
        public void ContinueContract(ContractStep trm)
        {
            if (InternalContinueContract(trm))
            {
                // Each successful continuation draws a month count for default. A positive count
                // cuts the contract at the step start, but not before begin + 1, and appends a
                // bankruptcy phase clipped to FinalEnd. Example: StepStart 24, begin 0, draw 6,
                // FinalEnd 240 cut at 24, add 6 months of bankruptcy and give ende 30.
                int bmon = (int)prototype.PoD.Draw();
                if (bmon > 0)
                {
                    int imon = Math.Max(trm.StepStart, begin + 1);
                    CutAt(imon);
                    bankruptyear = imon;
                    AddPhase(rec.phases.Create().Reset(Math.Min(bmon, (trm.FinalEnd - imon)), cphase.bankrott));
                    state = State.bankrupt;
                }
            }
        }

        public void AddPayments(ContractStep trm)
        {
            // Books only the overlap of step and contract; a step from 24 to 36 and a contract
            // from 30 to 90 book months 30 to 35.
            AddPayments(Math.Max(trm.StepStart, begin), Math.Min(trm.StepEnd, ende));
        }
        public cphase StateAt(int month)
        {
            // Phases are looked up by offset from begin; a month that no phase covers gives
            // cphase.unknown.
            var phase = phasen.IntervalAt(month - begin);
            return phase == null ? cphase.unknown : phase.option;
        }

    }
}
