/*
 * Models one simulated property. A TimeLine of EstateEvent stages steps a shared Worth month by
 * month to derive book values, depreciation, and advance and delayed payments, while Building
 * turns its units' rental contracts into an annual sale value. For a valuation, TimeLine walks its
 * stages in start order and gives each stage the Worth and the month to step to; each stage checks
 * Worth.nextmonth, books its amounts, and Worth.Deprecation moves nextmonth forward. For a sale,
 * SetSales must run first: it fills a Salesman table of payment delegates by price reference and
 * phase and builds one multiplier per configured entry. Sale then loads the Salesman with each
 * unit month's contract, space and prototype before a sale reference evaluates those delegates, so
 * each delegate reads whatever the Salesman holds at that moment.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using norlebex.Immo.BaseData;
using norlebex.Immo.Contracts;
using Evdavik;
using Evdavik.Destiny;
using Evdavik.TimeSeries;

#endregion

namespace norlebex.Immo.Simulation
{
    /// <summary>
    /// Building wraps a TimeLine whose last stage is the BuyAndOperate stage that fixes its
    /// operating window, and it values its compounds' units for sale; SetEnd and Reset change that
    /// stage's duration in place.
    /// </summary>
    [DebuggerDisplay("Building {startmonth}-{endmonth}")]
    public class Building
    {
        public readonly TimeLine timeline;
        public readonly bool OpenEnd;
        public bool SaleAtEnd;

        /// <summary>
        /// Null when SetSales received no usable sales data; Sale then returns 0.0.
        /// </summary>
        private Sales m_Sales;
        /// <summary>
        /// Built by SetSales from the Sales data; they stay unset until a SetSales call that has
        /// multipliers.
        /// </summary>
        protected internal IDistribution NebenkostenVerkauf;
        protected internal IDistribution AbschlagNotverkauf;
        protected internal IDistribution NebenkostenRelative;
        protected internal IDistribution DauerNotverkauf;

        public Sales Sales { get { return m_Sales; } }

        /// <summary>
        /// True only while a risk is active and month lies in the half-open range [start, start +
        /// duration): with start 10 and duration 3, months 10, 11 and 12 qualify and 13 does not.
        /// </summary>
        public bool InRisk(int month)
        {
            if (ActiveRisk == null)
                return false;

            return month >= ActiveRisk.start
                && month < ActiveRisk.start + ActiveRisk.duration;
        }

        public Building(TimeLine timeline, bool bOpenEnd)
        {
            // The last stage must be a BuyAndOperate, whose start and duration define startmonth
            // and endmonth; Last throws if the timeline has no stages.
            bao = timeline.stages.Last() as BuyAndOperate;
            if (bao == null)
                throw new InvalidOperationException();
            this.timeline = timeline;
            OpenEnd = bOpenEnd;
        }

        /// <summary>
        /// Exclusive end: start 12 and duration 120 give 132, the first month past the stage.
        /// </summary>
        public int endmonth { get { return bao.starttime + bao.duration; } }
        public int startmonth { get { return bao.starttime; } }

        public void SetSales(
            Sales sm,
            IFaktoreninventar fi, StringIndex kou)
        {
            // Missing sales data or an empty multiplier list switches selling off: the Salesman
            // and multipliers are cleared, so Sale returns 0.0.
            if (sm == null || sm.Multipliers == null || sm.Multipliers.Count == 0)
            {
                m_Sales = null;
                m_multiplier = null;
                man = null;
                return;
            }

            m_Sales = sm;
            NebenkostenVerkauf = sm.Nebenkosten.CreateDistribution();
            AbschlagNotverkauf = sm.AbschlagNotverkauf.CreateDistribution();
            NebenkostenRelative = sm.NebenkostenRelative.CreateDistribution();
            DauerNotverkauf = sm.DauerNotverkauf.CreateDistribution();

            // The price axis comes from every registered SalePrice reference, in its order; the
            // phase axis has these three names, which Debug later looks up by the same strings.
            man = new Salesman(
                SalePrice.AllReferences.Select(x => x.price).ToArray(),
                new string[] { "Normal", "Empty", "Bankrott" });

            // payments is indexed [price][phase]; each cell holds delegates that read the
            // Salesman's state when they are evaluated, not values computed now.
            man.payments[man.Prices.SafeIndexOf("Contract")][man.iEmpty] = SaleEmptyContract();
            man.payments[man.Prices.SafeIndexOf("Fix")][man.iEmpty] = SaleEmptyFix();
            man.payments[man.Prices.SafeIndexOf("Market")][man.iEmpty] = SaleEmptyMarket();
            // The Zero price gives all four payments as 0.0 in every phase.
            man.payments[man.Prices.SafeIndexOf("Zero")][man.iEmpty] = SaleZero();

            man.payments[man.Prices.SafeIndexOf("Contract")][man.iNormal] = SaleNormalContract();
            man.payments[man.Prices.SafeIndexOf("Fix")][man.iNormal] = SaleNormalFix();
            man.payments[man.Prices.SafeIndexOf("Market")][man.iNormal] = SaleNormalMarket();
            man.payments[man.Prices.SafeIndexOf("Zero")][man.iNormal] = SaleZero();

            // A bankrupt tenant is priced per reference: Contract falls back to the unrented fixed
            // price with estimated charges and costs, while Fix and Market keep the contract
            // month's real charges and costs.
            man.payments[man.Prices.SafeIndexOf("Contract")][man.iBankrott] = SaleBankrottContract();
            man.payments[man.Prices.SafeIndexOf("Fix")][man.iBankrott] = SaleBankrottFix();
            man.payments[man.Prices.SafeIndexOf("Market")][man.iBankrott] = SaleBankrottMarket();
            man.payments[man.Prices.SafeIndexOf("Zero")][man.iBankrott] = SaleZero();

            // Sale indexes this array by a prototype's or contract's kind number, so each entry's
            // position in sm.Multipliers is its lookup key.
            if (sm.DirectMultiplier)
                m_multiplier =
                    sm.Multipliers.Select(x =>
                        new DirectMultiplier(x, fi, kou, man.Prices)).ToArray();
            else
                m_multiplier =
                    sm.Multipliers.Select(x =>
                        new RLZMultiplier(x, fi, kou, man.Prices)).ToArray();
        }

        /// <summary>
        /// Holds one configured multiplier: the sale reference and price index for rented and for
        /// unrented space, their fixed prices, and a Value that UpdateValue redraws once per Sale
        /// call.
        /// </summary>
        internal abstract class Multiplier
        {
            public double Value { get; protected set; }
            public readonly SaleReference rentedreference;
            public readonly int rentedprice;
            public readonly double rentedfixprice;

            public readonly SaleReference unrentedreference;
            public readonly int unrentedprice;
            public readonly double unrentedfixprice;

            public readonly string kindtext;
            public readonly string rentedpricetext;
            public readonly string unrentedpricetext;

            public readonly int kind;

            public abstract void UpdateValue(int month);

            public Multiplier(SaleMultiplier sm, IFaktoreninventar fi, StringIndex kou, StringIndex prices)
            {
                // Registering the kind name in the shared StringIndex gives the numeric kind; the
                // text fields serve only the debugger display.
                kind = kou.Register(sm.kind);
                // FirstOrDefault leaves the reference null when no SaleReference matches the
                // configured name.
                rentedreference = SaleReference.AllReferences.Where(x => x.reference == sm.rentedreference).FirstOrDefault();
                rentedprice = prices.SafeIndexOf(sm.rentedprice);
                rentedfixprice = sm.rentedfixprice;

                unrentedreference = SaleReference.AllReferences.Where(x => x.reference == sm.unrentedreference).FirstOrDefault();
                unrentedprice = prices.SafeIndexOf(sm.unrentedprice);
                unrentedfixprice = sm.unrentedfixprice;

                kindtext = sm.kind;
                rentedpricetext = sm.rentedprice;
                unrentedpricetext = sm.unrentedprice;
            }
        }

        /// <summary>
        /// Multiplier whose Value divides one minus a drawn discount by a yearly rate plus a drawn
        /// risk surcharge.
        /// </summary>
        [DebuggerDisplay("Multiplier: Kind={kindtext} rentedprice={rentedpricetext} unrentedprice={unrentedpricetext}")]
        internal class RLZMultiplier : Multiplier
        {
            private readonly IDistribution m_abschlag;
            private readonly IDistribution m_risikozuschlag;
            private readonly IRisikofaktor m_rlz;

            public RLZMultiplier(SaleMultiplier sm, IFaktoreninventar fi, StringIndex kou, StringIndex prices) :
            base(sm, fi, kou, prices)
            {
                m_abschlag = sm.abschlag.CreateDistribution();
                m_risikozuschlag = sm.risikozuschlag.CreateDistribution();

                // The rate setting may be empty (rate 0), a number parsed with the current
                // culture, or the name of a factor in the inventory; an unknown name shows a
                // message box and falls back to 0.
                if (String.IsNullOrEmpty(sm.rlz))
                    m_rlz = new ConstFaktor(0.0);
                else
                {
                    double val;
                    if (!double.TryParse(sm.rlz, out val))
                    {
                        try { m_rlz = fi[sm.rlz]; }
                        catch (Exception)
                        {
                            Evdavik.Message.Box("unbekannter RLZ '" + sm.rlz + "' in Bodenrichtwert");
                            m_rlz = new ConstFaktor(0.0);
                        }
                    }
                    else
                        m_rlz = new ConstFaktor(val);
                }
            }

            public override void UpdateValue(int month)
            {
                // The rate is read by year, month / 12. Example: discount 0.1, rate 0.04 and
                // surcharge 0.01 give 0.9 / 0.05 = 18.
                Value = (1.0 - m_abschlag.Draw()) / (m_rlz[month / 12] + m_risikozuschlag.Draw());
            }
        }

        /// <summary>
        /// Multiplier whose Value is the drawn surcharge itself, with no dependence on month.
        /// </summary>
        [DebuggerDisplay("Multiplier: Kind={kindtext} rentedprice={rentedpricetext} unrentedprice={unrentedpricetext}")]
        internal class DirectMultiplier : Multiplier
        {
            private readonly IDistribution m_aufschlag;

            public DirectMultiplier(SaleMultiplier sm, IFaktoreninventar fi, StringIndex kou, StringIndex prices) :
            base(sm, fi, kou, prices)
            {
                m_aufschlag = sm.aufschlag.CreateDistribution();
            }

            public override void UpdateValue(int month)
            {
                Value = m_aufschlag.Draw();
            }
        }

        public bool Emergency { get { return m_emergency; } }

        /// <summary>
        /// Restores the duration saved by an emergency SetEnd and clears the active risk; an
        /// ordinary SetEnd is not undone here.
        /// </summary>
        public void Reset()
        {
            if (m_emergency)
            {
                bao.duration = m_savedduration;
                m_emergency = false;
            }
            ActiveRisk = null;
        }

        /// <summary>
        /// Moves the exclusive end of the operating stage to month: starttime 12 and month 60 give
        /// duration 48. Only an emergency end saves the previous duration for Reset.
        /// </summary>
        public void SetEnd(int month, bool Emergency)
        {
            if (Emergency)
                m_savedduration = bao.duration;
            bao.duration = month - bao.starttime;
            m_emergency = Emergency;
        }

        public IEnumerable<Unit> Units { get { foreach (Compound g in compounds) foreach (Unit u in g.units) yield return u; } }

        public Building Clone()
        {
            // MemberwiseClone is shallow: the clone shares timeline, the BuyAndOperate stage, the
            // Salesman and the multipliers with the original, so SetEnd on either changes both;
            // only the compound list is copied deeply.
            Building clone = (Building)this.MemberwiseClone();
            clone.compounds = new List<Compound>(compounds.Count);
            for (int i = 0; i < compounds.Count; ++i)
                clone.compounds.Add(compounds[i].Clone());

            return clone;
        }

        /// <summary>
        /// Sums, over the months before month, each unit month's price from its sale reference
        /// times the multiplier's Value, and scales a partial first year to twelve months.
        /// </summary>
        public double Sale(int month, List<string> dump)
        {
            if (m_Sales == null)
                return 0.0;

            // Multipliers are redrawn once per call, for the month before the sale, so every unit
            // month in this call uses the same Value per kind.
            man.month = month;
            man.salemonth = month - 1;
            foreach (Multiplier mp in m_multiplier)
                mp.UpdateValue(month - 1);

            double sale = 0.0;

            foreach (Compound g in compounds)
            {
                foreach (Unit u in g.units)
                {
                    // Covers at most the twelve months before month, never before startmonth and
                    // never at or past the unit's end: month 30 with startmonth 0 runs m = 18..29,
                    // and month 6 runs m = 0..5.
                    for (int m = Math.Max(startmonth, month - /*verkaufsmonat*/12); m < Math.Min(month, u.uende); ++m)
                    {
                        // The payment delegates read man.month and man.contract, so both must be
                        // set before any Result call.
                        man.month = m;
                        man.contract = u.contracts.IntervalAt(m);

                        man.phase = man.contract.StateAt(m);

                        // Empty space has no contract kind; the unit's space is split over the
                        // compound's prototypes, each priced with its own kind's multiplier: space
                        // 100 with shares 0.6 and 0.4 gives 60 and 40.
                        if (man.phase == cphase.empty)
                        {
                            foreach (DrawPrototype.Prototype p in g.prototypes)
                            {
                                man.sale = m_multiplier[p.kind];
                                man.space = man.contract.space * p.share;
                                man.prototype = p.p;

                                man.saleref = man.sale.unrentedreference;

                                if (dump != null)
                                    dump.Add(String.Format("*Unit {0}: Month {1}",
                                        u.id, m));

                                double price;

                                // When the Salesman reports an invalid state the price is NaN, and
                                // a NaN term makes the whole sum NaN.
                                if (man.IsValid())
                                {
                                    if (dump != null)
                                        Debug("Empty", man, dump);

                                    // Empty space uses the multiplier's unrented price index in
                                    // the Empty phase column.
                                    SalePayments p2 = man.payments[man.sale.unrentedprice][man.iEmpty];
                                    price = man.saleref.Result(p2);
                                }
                                else
                                    price = Double.NaN;

                                if (dump != null)
                                {
                                    dump.Add(String.Format("... Space={4} (Empty) Price {0} Art {1} in {2:0.#%} Multiplikator {3}",
                                                                    price,
                                                                    man.sale.kindtext,
                                                                    p.share,
                                                                    man.sale.Value,
                                                                    man.space
                                                            ));
                                }

                                sale += price * man.sale.Value;
                            }
                        }
                        else
                        {
                            // A rented unit is priced with the multiplier of its contract's kind
                            // over the full contract space.
                            man.sale = m_multiplier[man.contract.Kind];
                            man.space = man.contract.space;
                            man.prototype = man.contract.prototype;

                            man.saleref = man.sale.rentedreference;

                            if (dump != null)
                                dump.Add(String.Format("*Unit {0}: Month {1}",
                                    u.id, m));

                            double price;

                            if (man.IsValid())
                            {
                                SalePayments p2;
                                // A bankrupt contract uses the Bankrott column; every other
                                // non-empty phase uses the Normal column.
                                if (man.phase == cphase.bankrott)
                                {
                                    if (dump != null)
                                        Debug("Bankrott", man, dump);
                                    p2 = man.payments[man.sale.rentedprice][man.iBankrott];
                                }
                                else
                                {
                                    if (dump != null)
                                        Debug("Normal", man, dump);
                                    p2 = man.payments[man.sale.rentedprice][man.iNormal];
                                }

                                price = man.saleref.Result(p2);
                            }
                            else
                                price = Double.NaN;

                            if (dump != null)
                                dump.Add(String.Format("... Space={4} Price {0} Art {1}; Multiplikator {2} Month {3}",
                                                            price,
                                                            man.sale.kindtext,
                                                            man.sale.Value,
                                                            m,
                                                            man.space
                                                            ));

                            sale += price * man.sale.Value;
                        }
                    }
                }
            }

            // average sale
            if (month > 0 && month < 12)
            {
                // In the first year fewer months are summed, so the sum is divided by month and
                // multiplied by 12: month 4 triples it.
                sale /= month;
                sale *= 12;
            }
            if (dump != null)
                dump.Add("Verkauf: Jahressumme " + sale.ToString());
            return sale;
        }

        /// <summary>
        /// Writes one price line per price reference for the phase column whose name equals phase,
        /// so the strings passed here must match the phase names given in SetSales.
        /// </summary>
        private void Debug(string phase, Salesman man, List<string> debug)
        {
            SalePayments.DebugTitle(phase, debug);
            for (int p = 0; p < man.payments.Length; ++p)
                man.payments[p][man.Phases.SafeIndexOf(phase)].DebugPrice(man.Prices.StringOf(p), debug);
        }

        /// <summary>
        /// Empty space priced by contract earns nothing; its nonforwardable cost is the contract
        /// month's forwarded plus unforwarded expenses, which adds up to the full expense sum.
        /// </summary>
        private SalePayments SaleEmptyContract()
        {
            return new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
                {
                    return 0.0;
                }),
                charges = new SaleReference.SalePayment(() =>
                {
                    return 0.0;
                }),
                forwardablecosts = new SaleReference.SalePayment(() =>
                {
                    return 0.0;
                }),
                nonforwardablecosts = new SaleReference.SalePayment(() =>
                {
                    return RealForwardable() + RealUnforwardable();
                })
            };
        }

        /// <summary>
        /// Estimates charges and costs for empty or bankrupt space from the prototype's cost
        /// schedule at man.month, reading the cold rent through the same SalePayments.
        /// </summary>
        private class ExtraCosts
        {
            SalePayments sp;
            Salesman man;

            public ExtraCosts(SalePayments sp, Salesman man)
            {
                this.sp = sp;
                this.man = man;
            }

            public double ExtraForwardableCostsOrPauschale()
            {
                double pauschale;
                // A flat charge on the prototype's first rent price replaces the cost schedule:
                // its DrawLocked value is grown by the market price's CommonGrowth and multiplied
                // by space when the scale form is Mittel.
                var p = man.prototype.Rent.prices[0].Pauschalkosten;
                if (p != null)
                {
                    pauschale = p.DrawLocked() * man.prototype.Rent.marketprice.CommonGrowth;
                    if (man.prototype.Rent.scale == norlebex.Immo.Contracts.Stellplatz.ScaleForm.Mittel)
                        return pauschale * man.space;
                    else
                        return pauschale;
                }
                else
                    return ExtraForwardableCosts();
            }

            public double ExtraForwardableCosts()
            {
                return SumCreateForwardablePayments(man.prototype.Costs.CostsInMonth(man.month));
            }

            public double ExtraUnforwardableCosts()
            {
                return SumCreateUnforwardablePayments(man.prototype.Costs.CostsInMonth(man.month));
            }

            /// <summary>
            /// Each cost adds its forwardable fraction: a drawn payment of 100 with forwardable 0.3
            /// adds 30 here and 70 to the unforwardable sum. Costs tied to warm rent throw here.
            /// </summary>
            private double SumCreateForwardablePayments(SimCost[] r)
            {
                // Cold rent is fetched lazily, so the cold delegate runs only if some cost needs
                // it, and then only once.
                double? cold = null;
                double result = 0.0;
                double p;
                foreach (SimCost x in r)
                {
                    if (x.forwardable > 0.0)
                    {
                        p = x.DrawPaymentWithInflation() * x.forwardable;
                        if (x.PaymentFlag == PaymentFlag.MultiplySpace)
                            p *= man.space;
                        else if (x.PaymentFlag == PaymentFlag.MultiplyColdRent)
                        {
                            if (cold == null)
                                cold = sp.cold();
                            p *= cold.Value;
                        }
                        else if (x.PaymentFlag == PaymentFlag.MultiplyWarmRent)
                            throw new InvalidOperationException("TotalRent based costs cannot be forwarded");
                        result += p;
                    }
                }

                return result;
            }

            private double SumCreateUnforwardablePayments(SimCost[] r)
            {
                // Warm rent is cold rent plus charges, and each is fetched at most once.
                double? cold = null, charges = null;
                double result = 0.0;
                double p;

                foreach (SimCost x in r)
                {
                    // A fully forwardable cost (1.0) adds nothing here.
                    if (x.forwardable < 1.0)
                    {
                        p = x.DrawPaymentWithInflation() * (1.0 - x.forwardable);
                        if (x.PaymentFlag == PaymentFlag.MultiplySpace)
                            p *= man.space;
                        else if (x.PaymentFlag == PaymentFlag.MultiplyColdRent)
                        {
                            if (cold == null)
                                cold = sp.cold();
                            p *= cold.Value;
                        }
                        else if (x.PaymentFlag == PaymentFlag.MultiplyWarmRent)
                        {
                            if (cold == null)
                                cold = sp.cold();
                            if (charges == null)
                                charges = cold + sp.charges();
                            p *= charges.Value;
                        }
                        result += p;
                    }
                }
                return result;
            }
        }

        /// <summary>
        /// Empty space at market: cold rent is the prototype's market price for the sale year
        /// (salemonth / 12) and the current space; charges and costs are the ExtraCosts estimates
        /// built on that cold rent.
        /// </summary>
        private SalePayments SaleEmptyMarket()
        {
            SalePayments sp = new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
            {
                return man.prototype.Rent.MarketPrice(man.salemonth / 12, man.space);
            })
            };

            // ExtraCosts can take sp before its charges are set, because it calls sp.cold and
            // sp.charges only later, when a sum is evaluated.
            ExtraCosts extra = new ExtraCosts(sp, man);
            sp.charges = new SaleReference.SalePayment(extra.ExtraForwardableCostsOrPauschale);
            sp.forwardablecosts = new SaleReference.SalePayment(extra.ExtraForwardableCosts);
            sp.nonforwardablecosts = new SaleReference.SalePayment(extra.ExtraUnforwardableCosts);

            return sp;
        }

        /// <summary>
        /// Empty space at a fixed price: the multiplier's unrented price per unit of space times
        /// space.
        /// </summary>
        private SalePayments SaleEmptyFix()
        {
            SalePayments sp = new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
                {
                    return man.sale.unrentedfixprice * man.space;
                })
            };

            ExtraCosts extra = new ExtraCosts(sp, man);
            sp.charges = new SaleReference.SalePayment(extra.ExtraForwardableCostsOrPauschale);
            sp.forwardablecosts = new SaleReference.SalePayment(extra.ExtraForwardableCosts);
            sp.nonforwardablecosts = new SaleReference.SalePayment(extra.ExtraUnforwardableCosts);

            return sp;
        }

        private SalePayments SaleZero()
        {
            return new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
                {
                    return 0.0;
                }),
                charges = new SaleReference.SalePayment(() =>
                {
                    return 0.0;
                }),
                forwardablecosts = new SaleReference.SalePayment(() =>
                {
                    return 0.0;
                }),
                nonforwardablecosts = new SaleReference.SalePayment(() =>
                {
                    return 0.0;
                })
            };
        }

        /// <summary>
        /// A bankrupt contract priced by contract is valued like empty space: the unrented fixed
        /// price per space, with estimated charges and costs.
        /// </summary>
        private SalePayments SaleBankrottContract()
        {
            SalePayments sp = new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
            {
                return man.sale.unrentedfixprice * man.space;
            })
            };
            ExtraCosts extra = new ExtraCosts(sp, man);
            sp.charges = new SaleReference.SalePayment(extra.ExtraForwardableCostsOrPauschale);
            sp.forwardablecosts = new SaleReference.SalePayment(extra.ExtraForwardableCosts);
            sp.nonforwardablecosts = new SaleReference.SalePayment(extra.ExtraUnforwardableCosts);

            return sp;
        }

        /// <summary>
        /// Bankrupt at market: cold rent is the contract's initial price on the current market;
        /// charges and costs are the contract month's real figures.
        /// </summary>
        private SalePayments SaleBankrottMarket()
        {
            return new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
                {
                    return man.contract.rentprices.InitialPriceOnCurrentMarket();
                }),
                charges = new SaleReference.SalePayment(RealCharges),
                forwardablecosts = new SaleReference.SalePayment(RealForwardable),
                nonforwardablecosts = new SaleReference.SalePayment(RealUnforwardable)
            };
        }

        /// <summary>
        /// Bankrupt at a fixed price: the rented fixed price times the contract's space, with real
        /// charges and costs.
        /// </summary>
        private SalePayments SaleBankrottFix()
        {
            return new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
                {
                    return man.contract.space * man.sale.rentedfixprice;
                }),
                charges = new SaleReference.SalePayment(RealCharges),
                forwardablecosts = new SaleReference.SalePayment(RealForwardable),
                nonforwardablecosts = new SaleReference.SalePayment(RealUnforwardable)
            };
        }

        /// <summary>
        /// Normal contract: every payment is read from the contract month at man.month.
        /// </summary>
        private SalePayments SaleNormalContract()
        {
            return new SalePayments()
            {
                cold = new SaleReference.SalePayment(RealCold),
                charges = new SaleReference.SalePayment(RealCharges),
                forwardablecosts = new SaleReference.SalePayment(RealForwardable),
                nonforwardablecosts = new SaleReference.SalePayment(RealUnforwardable)
            };
        }

        /// <summary>
        /// Same payments as the bankrupt market case, built as separate delegate objects for their
        /// own cell.
        /// </summary>
        private SalePayments SaleNormalMarket()
        {
            return new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
                {
                    return man.contract.rentprices.InitialPriceOnCurrentMarket();
                }),
                charges = new SaleReference.SalePayment(RealCharges),
                forwardablecosts = new SaleReference.SalePayment(RealForwardable),
                nonforwardablecosts = new SaleReference.SalePayment(RealUnforwardable)
            };
        }

        private SalePayments SaleNormalFix()
        {
            return new SalePayments()
            {
                cold = new SaleReference.SalePayment(() =>
                {
                    return man.contract.space * man.sale.rentedfixprice;
                }),
                charges = new SaleReference.SalePayment(RealCharges),
                forwardablecosts = new SaleReference.SalePayment(RealForwardable),
                nonforwardablecosts = new SaleReference.SalePayment(RealUnforwardable)
            };
        }

        /// <summary>
        /// These four read the contract month at man.month, so they depend on Sale having set
        /// man.contract and man.month.
        /// </summary>
        public double RealCold()
        {
            return man.contract.months[man.month].IncomeCold;
        }

        public double RealCharges()
        {
            ContractMonth cm = man.contract.months[man.month];
            return cm.IncomeReal + cm.IncomePauschal;
        }

        public double RealForwardable()
        {
            return man.contract.months[man.month].forwardedexpenses;
        }

        /// <summary>
        /// Unforwarded cost is the month's total expenses minus what was forwarded: expenses of 500
        /// with 200 forwarded give 300.
        /// </summary>
        public double RealUnforwardable()
        {
            ContractMonth cm = man.contract.months[man.month];
            return cm.expenses.Sum() - cm.forwardedexpenses;
        }

        /// <summary>
        /// The timeline's last stage; SetEnd edits its duration directly.
        /// </summary>
        private readonly BuyAndOperate bao;
        /// <summary>
        /// The risk tested by InRisk; Reset clears it.
        /// </summary>
        public DrawnRisk ActiveRisk;

        /// <summary>
        /// Duration before an emergency SetEnd, restored by Reset.
        /// </summary>
        private int m_savedduration;
        private bool m_emergency;

        public SimCosts Costs;
        public SimRisks Risks;

        public List<Compound> compounds = new List<Compound>();

        private Multiplier[] m_multiplier;

        /// <summary>
        /// Mutable state shared by every payment delegate; Sale writes its fields before each
        /// evaluation.
        /// </summary>
        private Salesman man;
    }

    /// <summary>
    /// A construction share due after the construction period; Worth.Deprecation subtracts its
    /// value from VLuL once its month is stepped.
    /// </summary>
    public class DelayedPayments
    {
        public readonly int month;
        public readonly double value;

        public DelayedPayments(int month, double value)
        {
            this.month = month;
            this.value = value;
        }
    }

    /// <summary>
    /// Running valuation state that the stages step forward: the AHK fields are the depreciable
    /// bases, Building and Charges the remaining book values, afaValue the accumulated
    /// depreciation, afa the yearly rate, and nextmonth the first month not yet stepped.
    /// </summary>
    public class Worth
    {
        public double AHKBuilding;
        public double AHKCharges;
        public double Building;
        public double Plot;
        public double Charges;
        public double afaValue;
        public readonly List<DelayedPayments> payments;
        public double gelAnzahlungen;
        public double VLuL;
        public double afa;
        public int nextmonth;

        public Worth()
        {
            payments = new List<DelayedPayments>();
        }

        /// <summary>
        /// Sums the amounts of another Worth; afa, nextmonth and the delayed payments are not
        /// combined.
        /// </summary>
        public void Add(Worth bv)
        {
            Plot += bv.Plot;
            Charges += bv.Charges;
            Building += bv.Building;
            afaValue += bv.afaValue;
            AHKBuilding += bv.AHKBuilding;
            AHKCharges += bv.AHKCharges;
            gelAnzahlungen += bv.gelAnzahlungen;
            VLuL += bv.VLuL;
        }

        /// <summary>
        /// Clears the amounts, nextmonth and the delayed payments, but keeps afa.
        /// </summary>
        public void Reset()
        {
            Building = 0.0;
            Plot = 0.0;
            Charges = 0.0;
            afaValue = 0.0;
            AHKBuilding = 0.0;
            AHKCharges = 0.0;
            gelAnzahlungen = 0.0;
            VLuL = 0.0;
            nextmonth = 0;
            payments.Clear();
        }

        /// <summary>
        /// Depreciates months nextmonth..month at afa / 12 per month, capped at 1: afa 0.02 over
        /// months 0..11 gives factor 0.02, so an AHKBuilding of 100000 adds 2000 to afaValue and
        /// lowers Building by 2000, never below zero. With month = nextmonth - 1 the factor is 0.
        /// </summary>
        public void Deprecation(int month)
        {
            double factor = Math.Min(1.0, (afa / 12.0) * (month - nextmonth + 1));
            afaValue += (AHKBuilding + AHKCharges) * factor;
            Building -= Math.Min(Building, AHKBuilding * factor);
            Charges -= Math.Min(Charges, AHKCharges * factor);

            if (payments.Count > 0)
            {
                // Delayed payments due in the stepped months reduce VLuL.
                VLuL -= payments.Where(x => x.month >= nextmonth && x.month <= month).Sum(x => x.value);
            }

            // Advancing nextmonth keeps the same months from being depreciated or paid twice.
            nextmonth = month + 1;
        }
    }

    /// <summary>
    /// A timeline stage from starttime. TimeLine.Add overwrites the previous stage's duration, so
    /// only the last stage keeps its own; nexttime is the first month after the stage and endtime
    /// its last month.
    /// </summary>
    [DebuggerDisplay("{GetType().Name} [{starttime}-{nexttime}] Duration {duration}")]
    public abstract class EstateEvent
    {
        public readonly int starttime;
        public int duration;

        public abstract void StepTo(
            Worth worth,
            int month);

        protected int nexttime { get { return starttime + duration; } }
        protected int endtime { get { return starttime + duration - 1; } }

        protected EstateEvent(int starttime, int duration)
        {
            this.starttime = starttime;
            this.duration = duration;
        }
    }

    /// <summary>
    /// Purchase followed by operation: books the purchase amounts on its first step and depreciates
    /// at its rate.
    /// </summary>
    public class BuyAndOperate : EstateEvent
    {
        public readonly double Building;
        public readonly double Plot;
        public readonly double Charges;
        public readonly double afa;

        public BuyAndOperate(int starttime, int duration,
            double Building, double Plot, double Charges, double afa) : base(starttime, duration)
        {
            this.Building = Building;
            this.Plot = Plot;
            this.Charges = Charges;
            this.afa = afa;
        }

        public override void StepTo(Worth worth, int month)
        {
            // Stages must be stepped in order, without gaps before their start. A purchase followed by a stage in its
            // own month (a construction begun in the purchase month) is stepped to the month before: it books its values.
            if (month < worth.nextmonth - 1)
                throw new InvalidOperationException();

            // A step may not begin before the stage: TimeLine sets nextmonth to the first stage's
            // start, and each step advances it.
            if (worth.nextmonth < starttime)
                throw new InvalidOperationException();

            // Amounts are booked only on the step that begins at the stage start, so later steps
            // of the same stage do not add them again.
            if (worth.nextmonth == starttime)
            {
                worth.AHKBuilding += Building;
                worth.AHKCharges += Charges;
                worth.Building += Building;
                worth.Plot += Plot;
                worth.Charges += Charges;
            }
            // A NaN rate keeps the rate left by the previous stage.
            if (!double.IsNaN(afa))
                worth.afa = afa;
            worth.Deprecation(month);
        }
    }

    /// <summary>
    /// Construction cost is drawn on each step and partly paid in advance during the period; on the
    /// step that reaches the last construction month it is booked as building value, and later
    /// shares become DelayedPayments.
    /// </summary>
    public class Construction : EstateEvent
    {
        private readonly IDistribution costs;
        private readonly bool ImmediateDeprecation;
        public readonly double afa;

        private readonly ConstructionShareList shares;

        public Construction(int starttime, int duration,
            IDistribution costs, bool ImmediateDeprecation,
            double afa,
            ConstructionShareList shares) : base(starttime, duration)
        {
            this.ImmediateDeprecation = ImmediateDeprecation;
            this.costs = costs;
            this.afa = afa;

            // A null share list becomes empty, so no advance or delayed payments arise.
            this.shares = shares == null ? new ConstructionShareList() : shares;
        }

        public override void StepTo(Worth worth, int month)
        {
            // Unlike BuyAndOperate, a construction step must cover at least one new month.
            if (month < worth.nextmonth)
                throw new InvalidOperationException();

            if (worth.nextmonth < starttime)
                throw new InvalidOperationException();

            double payed = costs.DrawLocked();

            // Immediate depreciation writes off the current book values and this construction's
            // cost at once.
            if (ImmediateDeprecation)
            {
                worth.afaValue += worth.Building + worth.Charges + payed;
                worth.Building = 0.0;
                worth.Charges = 0.0;
            }

            // Advance payments cover the shares due inside the construction period that fall in
            // this step, from nextmonth up to and including month.
            worth.gelAnzahlungen +=
                payed * shares.Where(x => starttime + x.Month <= month && starttime + x.Month >= worth.nextmonth && starttime + x.Month <= endtime).Sum(x => x.share);

            // Set only when this step covers the last construction month; it is computed before
            // Deprecation, which moves nextmonth past that month.
            bool payAfterwards = month >= endtime && endtime >= worth.nextmonth;

            // Depreciation runs before the cost is booked, so the new cost is not depreciated in
            // this step and the previous rate applies.
            worth.Deprecation(month);

            if (payAfterwards)
            {
                worth.Building += payed;
                worth.AHKBuilding += payed;
                // Example: cost 1000, start 10, duration 6 (endtime 15), shares 0.3 at Month 0,
                // 0.5 at Month 5 and 0.2 at Month 8. Stepping 10..15 collects 800 in advance
                // payments, leaving VLuL at 200 and a delayed payment of 200 at month 18, which
                // Deprecation removes once month 18 is stepped.
                worth.VLuL = payed - worth.gelAnzahlungen;
                worth.gelAnzahlungen = 0.0;

                // From here on, later Deprecation calls use the construction's own rate.
                worth.afa = afa;

                var r = shares.Where(x => starttime + x.Month > endtime);
                if (r.Any())
                {
                    foreach (ConstructionShare x in r)
                    {
                        worth.payments.Add(new DelayedPayments(starttime + x.Month, x.share * payed));
                    }
                }
            }
        }
    }

    /// <summary>
    /// After a sale the book values are zero; stepping only advances nextmonth, with no
    /// depreciation.
    /// </summary>
    public class SellValue : EstateEvent
    {
        public SellValue(int starttime, int duration) : base(starttime, duration)
        {
        }

        public override void StepTo(Worth worth, int month)
        {
            if (month < worth.nextmonth)
                throw new InvalidOperationException();

            if (worth.nextmonth < starttime)
                throw new InvalidOperationException();

            if (worth.nextmonth == starttime)
            {
                worth.Building = 0.0;
                worth.Plot = 0.0;
                worth.Charges = 0.0;
            }

            worth.nextmonth = month + 1;
        }
    }

    /// <summary>
    /// Ordered stages of one property plus its plot data; CurrentValue replays the stages from
    /// scratch for a given month.
    /// </summary>
    public class TimeLine
    {
        public double Beleihungssatz;
        public double Area;
        public double PricePerQM;

        string m_PricePerQMRF;

        InflationInventar m_fi;
        ImmoInflation m_rf;

        public string PricePerQMRF
        {
            get { return m_PricePerQMRF; }
            set
            {
                m_PricePerQMRF = value;
                // Without a factor name the growth is a cumulative constant of 1.0; otherwise the
                // series is created from the inflation inventory with that name and 1.0.
                if (String.IsNullOrEmpty(value))
                    m_rf = new CumInflation(new Constant(1.0));
                else
                    m_rf = m_fi.Create(value, 1.0);
            }
        }

        public readonly List<EstateEvent> stages;

        public int startmonth
        {
            // First and Last throw on an empty list, so these need at least one stage.
            get { return stages.First().starttime; }
        }

        public int nextmonth
        {
            // Uses the last stage's own duration, which Add never overwrites.
            get { return stages.Last().starttime + stages.Last().duration; }
        }

        public TimeLine(InflationInventar fi)
        {
            stages = new List<EstateEvent>();
            m_fi = fi;
            PricePerQMRF = null; // a line without a plot: no growth of its (zero) land value
        }

        /// <summary>
        /// Stages must come in non-decreasing start order; each new stage sets the previous one's
        /// duration to the gap, so starts 0 then 24 give the first stage duration 24, and equal
        /// starts give 0.
        /// </summary>
        public void Add(EstateEvent value)
        {
            if (stages.Count > 0)
            {
                if (value.starttime < stages.Last().starttime)
                    throw new InvalidOperationException("Steps not in chronological order");
                stages.Last().duration = value.starttime - stages.Last().starttime;
            }
            stages.Add(value);
        }

        /// <summary>
        /// Evaluates into a fresh Worth, so no caller's state is touched.
        /// </summary>
        public string Dump(int month)
        {
            Worth bv = new Worth();
            CurrentValue(month, bv);
            return String.Format("month: {0} Building {1} Plot {2} Charges {3} Afa {4}", month, bv.Building, bv.Plot, bv.Charges, bv.afaValue);
        }

        /// <summary>
        /// Replays the stages up to month. A stage whose successor starts by month is stepped to
        /// the month before that successor; the current stage is stepped to month, but no further
        /// than its nexttime. A month before the first start leaves the Worth reset. Example:
        /// stages at 0, 24 and 30 with month 27 step the first to 23 and the second to 27.
        /// </summary>
        private void CurrentValueCumAfa2(int month, Worth b)
        {
            b.Reset();
            if (stages.Count == 0)
                return;

            b.nextmonth = stages[0].starttime;

            for (int i = 0; i < stages.Count; ++i)
            {
                EstateEvent r = stages[i];
                if (month < r.starttime)
                    return;

                if (i + 1 == stages.Count || stages[i + 1].starttime > month)
                {
                    r.StepTo(b, Math.Min(month, r.starttime + r.duration));
                    return;
                }
                r.StepTo(b, stages[i + 1].starttime - 1);
            }

            throw new InvalidOperationException();
        }

        /// <summary>
        /// Two replays give this year's depreciation: the first, to (month / 12) * 12 - 1, captures
        /// the afaValue accumulated before the year, and the second, to month, sets every field.
        /// Their difference stays in afaValue, so month 30 yields the depreciation of months
        /// 24..30; in the first year the first replay goes to -1.
        /// </summary>
        public void CurrentValue(int month, Worth b)
        {
            double bb = 0.0;

            CurrentValueCumAfa2(
                ((month / 12) * 12) - 1,
                b
                );
            bb = b.afaValue;

            CurrentValueCumAfa2(month, b);
            b.afaValue -= bb;
        }

        /// <summary>
        /// Land value: area times price per square metre times the growth rate of the selected
        /// inflation series.
        /// </summary>
        public double BRW(int month)
        {
            return Area * PricePerQM
                * m_rf.GrowthRate;
        }

        public void EvaluateBuilding(int month, List<string> dump)
        {
        }
    }

}
