/*
 * Simulates a property portfolio year by year like its base class, but also draws each compound
 * after every simulated year and writes monthly, yearly and per-contract statistics into a text
 * list. Initialize clears that list, runs the base setup and then creates a painter for every
 * compound. YearStep repeats the base year logic with the list passed as the valuation dump, and
 * then calls Paint and YearStatistic. Once the final year has been stepped, Step appends the
 * contract statistics and disposes the painted compounds. The casts to PaintedCompound hold
 * because InitializeBuilding in the base class only ever creates PaintedCompound instances.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Graph;
using Evdavik.TimeSeries;
using System.Threading;

namespace norlebex.Immo.Simulation
{
    public class PaintingSimulator : Simulator
    {
        /// <summary>
        /// Control that Paint refreshes after each simulated year.
        /// </summary>
        private Control owner;
        /// <summary>
        /// Collects the DebugText messages, valuation dump lines and statistics. It is cleared in
        /// Initialize and exposed through DebugList.
        /// </summary>
        private List<String> debuglist;

        public PaintingSimulator(ImmoDoc doc, IFaktoreninventar fi, Control owner, DateTime starttime)
            :
            base(doc, fi, starttime)
        {
            // Replaces the EmptyNamer set by the base constructor, so contractors get names drawn
            // from the male first names using the shared static rnd.
            ContractorNames = new Namer(Simulator.firstnames.male, rnd);
            this.owner = owner;
            this.debuglist = new List<string>();
        }

        /// <summary>
        /// Overrides the base no-op, so the messages InitializeBuilding writes while creating
        /// compounds and units end up in debuglist.
        /// </summary>
        protected override void DebugText(string line)
        {
            debuglist.Add(line);
        }

        /// <summary>
        /// Selects buildings whose month range covers January of the year. Each painter is moved to
        /// the year's last month, clamped below endmonth and never under 0. Example: year 2 with
        /// endmonth 30 gives min(29, 35) = 29.
        /// </summary>
        private void Paint(int year)
        {
            foreach (Building building in this.buildings.Where(x => x.endmonth >= year * 12 && x.startmonth <= year * 12))
                foreach (PaintedCompound compound in building.compounds)
                {
                    compound.UpdatePainter(Math.Max(0, Math.Min(building.endmonth - 1, year * 12 + 11)));
                    compound.root.InvalidateAll();
                }
            // Update makes the control repaint its invalidated areas at once. The 100 ms pause
            // keeps each yearly frame on screen before the next year runs.
            owner.Update();
            Thread.Sleep(100);
        }

        public override void Step()
        {
            // base.Step runs Initialize on the first call and then one YearStep. Afterwards
            // nextyear counts the completed years, so this check becomes true once the final year
            // has run.
            base.Step();
            if (this.nextyear >= this.m_doc.SimulationYears)
            {
                ContractStatistic(debuglist, this.buildings);
                foreach (Building b in this.buildings)
                    foreach (Compound c in b.compounds)
                        ((PaintedCompound)c).Dispose();
            }

        }

        /// <summary>
        /// Repeats the base YearStep instead of calling it, so that debuglist rather than null
        /// reaches the Prices evaluation methods. Painting and statistics then follow the
        /// valuation.
        /// </summary>
        protected internal override void YearStep(int year)
        {
            InflationStep(year);
            m_prices.Reset();
            foreach (Building building in this.buildings)
            {
                // Same rule as the base: in year 0 a building ending at month 0 still counts; in
                // later years a building ending exactly at year*12 is skipped.
                if ((year == 0 ? building.endmonth >= 0 : building.endmonth > year * 12) && building.startmonth < 12 * (year + 1))
                {
                    trm.StepStart = Math.Max(year * 12, building.startmonth);
                    trm.StepEnd = Math.Min((year + 1) * 12, building.endmonth);
                    trm.FinalEnd = building.endmonth;
                    trm.OpenEnd = building.OpenEnd;
                    if (trm.StepEnd > trm.StepStart)
                        foreach (Unit unit in building.Units)
                        {
                            unit.Step(trm, rec, ContractorNames);
                            unit.contracts.UpdateCache(trm.StepEnd);
                        }
                    this.m_prices.EvaluateBuilding(building, trm.StepEnd, debuglist);
                }
            }
            foreach (var v in timelines)
                m_prices.EvaluateBuildingConstruction(v, year * 12 + 11, debuglist);
            // Paint runs after all units of the year have been stepped, so the painters reflect
            // the year's final contract state.
            Paint(year);
            YearStatistic(year, debuglist, this.buildings);
        }

        public override void Initialize()
        {
            debuglist.Clear();
            base.Initialize();
            foreach (Building b in this.buildings)
                foreach (Compound c in b.compounds)
                    ((PaintedCompound)c).CreatePainter();
        }

        /// <summary>
        /// Returns the live list itself, so a caller holding it sees lines added by later steps and
        /// loses them after the next Initialize.
        /// </summary>
        public IEnumerable<string> DebugList
        {
            get
            {
                return debuglist;
            }
        }

        /// <summary>
        /// For each building overlapping the year, writes monthly lines per compound with a yearly
        /// summary after December. It then adds the building's cost payments per month and, if the
        /// building has a timeline, its dump at the year's last month.
        /// </summary>
        public static void YearStatistic(int year, List<string> list, IEnumerable<Building> buildings)
        {
            foreach (Building bld in buildings.Where(x => x.endmonth >= year * 12 && x.startmonth <= year * 12 + 12))
            {
                foreach (Compound comp in bld.compounds)
                {
                    list.Add(String.Format("\t\tMonatsstatistiken=={0}==========================================", comp.id));
                    double sumTotal = 0;
                    double sumEmpty = 0;
    	            double sumIncome = 0;
    	            double sumIncomeM = 0;
    	            double sumMaxIncomeY = 0;
                    // Covers only the months where the building and the year overlap. Example:
                    // startmonth 15 in year 1 gives j = 15..23 when endmonth is at least 24.
                    for (int j = Math.Max(bld.startmonth, year * 12); j < Math.Min(bld.endmonth,(year + 1) * 12); j++)
                    {
                        double total = 0;
                        double empty = 0;
				        double income = 0;
                        foreach (Unit u in comp.units)
                        {
                            Contract c = u.ContractAt(j);
                            total += c.space;
                            if (c.StateAt(j) == cphase.empty)
                                empty += c.space;
					        income += u.months[j].IncomeCold;
                        }
				        // The market price sum is rebuilt only at January, using the January space
				        // total. For a building that starts after January it stays 0 for that
				        // year's months.
				        if(j%12==0){
					        sumMaxIncomeY=0;
					        foreach(var k in comp.prototypes){
                                double x = 0;
                                if (k.p.Rent != null)
                                    x += k.p.Rent.MarketPrice(year);
                                if (k.p.Rent2 != null)
                                    x += k.p.Rent2.MarketPrice(year);
                                double y = x*k.share;
					            if(k.p.Rent != null && k.p.Rent.scale==RentScale.Unit)
					                y/=total;
                                sumMaxIncomeY += y;
					        }
				        }
				        double sumMaxIncomeM = total * sumMaxIncomeY;
                        list.Add(String.Format("\t\t\tMonat {0}: Totalspace {1} EmptySpace {2} Leerstandsquote= {3:0.##%} Umsatz:{4:#,##0.00} MarktpreisQM:{5:#,##0.00} Marktmöglicher Umsatz:{6:#,##0.00} Umsatzerfüllungsquote:{7:0.##%}", j, total, empty, empty / total, income,sumMaxIncomeY, sumMaxIncomeM, income / sumMaxIncomeM));
                        sumEmpty += empty;
                        sumTotal += total;
				        sumIncome += income;
				        sumIncomeM += sumMaxIncomeM;
                        // The yearly line is written only when December is part of the range.
                        // After it, the sums restart for the next year.
                        if (j % 12 == 11)
                        {
                            list.Add(String.Format("\t\t\tJahr {0}: Totalspace {1} EmptySpace {2} Leerstandsquote= {3:0.##%} Umsatz:{4:#,##0.00} Marktmöglicher Umsatz:{5:#,##0.00} Umsatzerfüllungsquote:{6:0.##%}", j / 12, sumTotal, sumEmpty, sumEmpty / sumTotal, sumIncome, sumIncomeM, sumIncome / sumIncomeM));
                            sumTotal = 0;
                            sumEmpty = 0;
					        sumIncome=0;
					        sumIncomeM=0;
                        }
                    }
                }
                if (bld.Costs != null)
                {
                    list.Add("Gebäudekosten++++++++++++");
                    // Starts at the year's first month even before the building starts. Months
                    // before startmonth give a negative relativemonth and are skipped.
                    for (int k = year * 12; k < Math.Min(bld.endmonth,(year + 1) * 12); k++)
                    {
                        int relativemonth = k - bld.startmonth;
                        if (relativemonth >= 0 && bld.Costs.bAny)
                        {
                            foreach (SimCost sc in bld.Costs.CostsInMonth(relativemonth))
                            {
                                // For MultiplySpace costs, the drawn amount is scaled by the
                                // contracted space of all the building's units in that month.
                                // Example: 2 × 500 = 1000.
                                double amount = sc.DrawPaymentWithInflation();
                                double tu = bld.Units.Sum(x => x.ContractAt(k).space);
                                if (sc.PaymentFlag == PaymentFlag.MultiplySpace)
                                    amount *= tu;
                                list.Add(String.Format("\t\t\tMonat {0}:  TotalSpace {1} {2} {3}", k, tu, sc.cid, amount));
                            }
                        }
                    }
                }
                if (bld.timeline != null)
                    list.Add("Gebäudewert : "+ bld.timeline.Dump(year*12+11));
            }
        }
        /// <summary>
        /// Lists every contract of every unit, and each of its phases with their month count and
        /// option, for all buildings regardless of year.
        /// </summary>
        public static void ContractStatistic(List<string> list, IEnumerable<Building> buildings)
        {
            foreach (Building bld in buildings)
                foreach (Compound comp in bld.compounds)
                {
                    list.Add("\t\t=============================================");
                    foreach (Unit un in comp.units)
                    {
                        list.Add("\t\t------------------------------------------");
                        foreach (Contract con in un.contracts)
                        {
                            list.Add(String.Format("\t\t*Unit {0} - Prototype {1} - Contractor {2}, Begin: {3} Ende: {4}, Fläche : {5}", un.id, con.PrototypeName, con.contractor,con.begin, con.ende,con.space));
                            foreach (var v in con.Phasen_)
                                list.Add(String.Format("\t\t\t*Monate {0} Art:{1}", v.months, v.option));
                        }
                    }
                }
        }
    }
}
