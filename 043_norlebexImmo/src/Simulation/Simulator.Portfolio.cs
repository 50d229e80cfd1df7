/*
 * Builds a property portfolio model from the document's first graph layer and advances it one year
 * per step. Initialize validates the cost definitions and the line shapes, and creates prototypes
 * keyed by type name. It then turns each chain of nodes into a TimeLine with its buildings,
 * compounds and units. Step and Run call YearStep for each year up to SimulationYears. YearStep
 * applies inflation, steps every unit's contracts over the months its building is active, and adds
 * valuation sums into the shared Prices object. That object is reset at the start of each year. A
 * single ContractStep is reused for every building, with its fields overwritten before each
 * building's units are stepped.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using norlebex.Immo.Properties;
using Evdavik.Destiny;
using Evdavik.Graph;
using Evdavik.TimeSeries;

namespace norlebex.Immo.Simulation
{
    public class Simulator
    {
        private static firstnames m_firstnames;
        /// <summary>
        /// Deserialized from an embedded XML resource on first access and kept in a static field
        /// for all later simulators.
        /// </summary>
        public static firstnames firstnames
        {
            get
            {
                if (m_firstnames == null)
                {
                    StringReader srd = new StringReader(Resources.vornamen_TOP500_2009);
                    XmlSerializer ser = new XmlSerializer(typeof (firstnames));
                    m_firstnames = (firstnames) ser.Deserialize(srd);
                    srd.Close();
                }
                return m_firstnames;
            }
        }

        /// <summary>
        /// EmptyNamer unless a derived class assigns a different Namer.
        /// </summary>
        internal Namer ContractorNames;
        /// <summary>
        /// Static, so it is shared by all simulator instances and the namers built from it.
        /// </summary>
        protected static Random rnd = new Random();
        private const bool bOpenEnd = true;
        /// <summary>
        /// -1 before Initialize, otherwise the index of the next year to simulate. It equals
        /// SimulationYears once all years have run.
        /// </summary>
        public int nextyear { get; private set; }
        protected ImmoDoc m_doc;
        public readonly Recycler rec = new Recycler();
        protected InflationInventar ii;
        protected internal SimPrototype[] inflatableprototypes;
        protected List<Building> buildings;
        public List<TimeLine> timelines;
        /// <summary>
        /// Field initializers run before the constructor body, so creating the first Simulator
        /// already triggers loading the first names.
        /// </summary>
        private readonly Namer UnitNames = new Namer(firstnames.female, rnd);
        public State state;
        public MarketPrices MarketPrices;
        /// <summary>
        /// Reused for every building; YearStep overwrites its start, end, final end and open-end
        /// fields before stepping that building's units.
        /// </summary>
        protected ContractStep trm;
        protected IFaktoreninventar m_fi;
        private DateTime starttime;
        /// <summary>
        /// Index of all KindOfUse kinds, filled in the constructor and handed to prototypes,
        /// compounds and sales.
        /// </summary>
        private StringIndex m_kou;

        public Simulator(ImmoDoc doc, IFaktoreninventar fi, DateTime starttime)
        {
            m_doc = doc;
            m_fi = fi;
            state = State.unstarted;
            // A negative value makes the first Step call Initialize.
            nextyear = -1;
            this.starttime = starttime;
            ContractorNames = new EmptyNamer();
            m_prices = new Prices();
            trm = new ContractStep();
            timelines = new List<TimeLine>();
            m_kou = new StringIndex(KindOfUse.AllKinds.Count(), true);
            foreach (KindOfUse kou in KindOfUse.AllKinds)
                m_kou.Register(kou.kind);
        }

        public List<Building> Buildings
        {
            get { return buildings; }
        }

        /// <summary>
        /// Flattens buildings, compounds and units lazily. It needs buildings, which Initialize
        /// creates.
        /// </summary>
        public IEnumerable<Unit> Units
        {
            get
            {
                foreach (Building b in buildings)
                    foreach (Compound c in b.compounds)
                        foreach (Unit u in c.units)
                            yield return u;
            }
        }

        protected virtual void DebugText(string line)
        {
        }

        /// <summary>
        /// Turns one chain of nodes into one TimeLine. Buy must come first and only once; Sell
        /// needs an earlier stage and a building and must be last. Buildings are initialized only
        /// after the whole chain has been read, so every stage is already on the timeline by then.
        /// </summary>
        private void CreateTimeline(List<NodeObj> line, Dictionary<string, SimPrototype> prototypes, SimCostDefinitions def)
        {
            TimeLine tl = new TimeLine(ii);
            timelines.Add(tl);
            bool bSetToSold = false;
            List<NodeObj> buildingnodes = new List<NodeObj>();
            List<Building> newbuildings = new List<Building>();
            foreach (NodeObj lnode in line)
            {
                if (bSetToSold)
                    throw new InvalidOperationException("no elements after sale allowed");
                switch (lnode.SpeciesName)
                {
                    case "Buy":

                        {
                            if (tl.stages.Count > 0)
                                throw new InvalidOperationException("more than one buy per building or buy not first element");
                            DateTime kaufdatum = lnode.ItemObject<DateTime>("Kaufdatum");
                            // Starts at the months between the simulation start and the purchase
                            // date, and runs to the end of the simulated period.
                            BuyAndOperate ea = new BuyAndOperate(Unit.TotalMonths(starttime, kaufdatum), m_doc.SimulationYears*12, lnode.Item("ValueBuilding"), lnode.Item("ValuePlot"), lnode.Item("ValueCharges"), lnode.Item("Afa"));
                            tl.Area = lnode.Item("Area");
                            tl.Beleihungssatz = lnode.Item("Beleihungssatz");
                            tl.Add(ea);
                            break;
                        }
                    case "Sell":

                        {
                            if (tl.stages.Count == 0)
                                throw new InvalidOperationException("sell cannot be the first element");
                            if (newbuildings.Count == 0)
                                throw new InvalidOperationException("no building before sale");
                            Sales verkaufsofferte = lnode.ItemObject<Sales>("Sales");
                            Building lastnewbuilding = newbuildings.Last();
                            foreach (Building b2 in newbuildings)
                                b2.SetSales(verkaufsofferte, m_fi, m_kou);
                            // Only the last building of the chain gets SaleAtEnd and a SellValue
                            // stage, and only for a sale in or after the start year. Every other
                            // building keeps SaleAtEnd false.
                            if (lastnewbuilding.Sales != null && lastnewbuilding.Sales.Verkauf.Year >= starttime.Year)
                            {
                                lastnewbuilding.SaleAtEnd = true;
                                lastnewbuilding.timeline.Add(new SellValue(Unit.TotalMonths(starttime, lastnewbuilding.Sales.Verkauf), 0));
                            }
                            else
                            {
                                lastnewbuilding.SaleAtEnd = false;
                            }
                            // Any further node in this chain now throws at the top of the loop.
                            bSetToSold = true;
                            break;
                        }
                    default:
                        if (lnode.SpeciesName == "Construction")
                        {
                            int starttimemonths = Unit.TotalMonths(starttime, lnode.ItemObject<DateTime>("Begin"));
                            int durationmonths = (int)lnode.Item("Dauer");
                            Construction c = new Construction(starttimemonths, durationmonths, lnode.ItemObject<Evdavik.Distribution.Cabinet>("construction").CreateDistribution(), lnode.ItemObject<bool>("ImmediateDepreciation"), lnode.Item("Afa"), lnode.ItemObject<ConstructionShareList>("shares"));
                            tl.Add(c);
                        }
                        else if (lnode.SpeciesName == "Building")
                        {
                            // A building not preceded by a BuyAndOperate stage gets an implicit
                            // zero-value one, with NaN as its Afa, starting at the timeline's next
                            // month.
                            if (tl.stages.Count == 0 || !(tl.stages.Last() is BuyAndOperate))
                            {
                                BuyAndOperate ea = new BuyAndOperate(tl.nextmonth, m_doc.SimulationYears*12, 0, 0, 0, double.NaN);
                                tl.Add(ea);
                            }
                            Building building = new Building(tl, true);
                            building.SaleAtEnd = false;
                            building.Risks = new SimRisks(lnode.ItemObject<BuildingRiskList>("BuildingRisks") ?? new BuildingRiskList());
                            newbuildings.Add(building);
                            buildingnodes.Add(lnode);
                        }
                        break;
                }
            }
            for (int i = 0; i < newbuildings.Count; i++)
            {
                // buildingnodes and newbuildings are filled together, so equal indices refer to
                // the same building.
                InitializeBuilding(tl, newbuildings[i], buildingnodes[i], prototypes, def);
            }
            buildings.AddRange(newbuildings);
        }

        /// <summary>
        /// Reads the price per area from a parent Plot node when there is one. Each Compound child
        /// becomes a PaintedCompound with its units, but it joins the building only if Create
        /// succeeds. Known contracts are then assigned to the first units in order.
        /// </summary>
        private void InitializeBuilding(TimeLine timeline, Building building, NodeObj r, Dictionary<string, SimPrototype> prototypes, SimCostDefinitions def)
        {
            var plotbuqu = m_doc.Layers[0].FindParents(r).Where(x => x.SpeciesName == "Plot");
            var plot = plotbuqu.FirstOrDefault();
            if (plot != null)
            {
                timeline.PricePerQM = plot.Item("BRW");
                timeline.PricePerQMRF = plot.ItemObject<string>("BRWRF");
            }
            foreach (NodeObj c in m_doc.Layers[0].FindChilds(r))
                if (c.SpeciesName == "Compound")
                {
                    PaintedCompound newcompound = new PaintedCompound(c, c.OID, building);
                    CostList costlist = c.ItemObject<CostList>("Costs");
                    if (costlist == null)
                        costlist = new CostList();
                    Evdavik.Distribution.Cabinet uberschreibung = c.ItemObject<Evdavik.Distribution.Cabinet>("AreaPerUnit");
                    // The unit size distribution is first given a minimum of 1 and then rounded.
                    IDistribution unitsize = SDistribution.Round(SDistribution.Minimum(uberschreibung.CreateDistribution(), 1),1);
                    DebugText(String.Format("\tCompound {0}; NumberOfUnits={1}", c.ItemObject<string>("Titel"), c.Item("NumberOfUnits")));
                    double numberofunits = c.Item("NumberOfUnits");
                    // Because NumberOfUnits is a double, a fraction rounds up: 2.5 creates units
                    // for i = 0, 1 and 2.
                    for (int i = 0; i < numberofunits; i++)
                    {
                        Unit u = new Unit(newcompound, UnitNames.Next(), unitsize, SimCosts.CreateSimCosts(costlist, def, ii), rec, m_doc.SimulationYears, building.startmonth, def.definitions.Length);
                        DebugText(String.Concat("\t\tUnit ", u.id));
                        newcompound.units.Add(u);
                    }
                    OpportunityList oplist = c.ItemObject<OpportunityList>("ContractOpportunities");
                    if (newcompound.Create(prototypes, oplist, m_kou))
                    {
                        building.compounds.Add(newcompound);
                        DebugText("\tSimulate Contracts");
                        int KnownContractsCount = 0;
                        int ReservedUnitCount = 0;
                        KnownContractList knowncontracts = c.ItemObject<KnownContractList>("KnownContracts");
                        if (knowncontracts != null)
                        {
                            KnownContractsCount = knowncontracts.Count;
                            ReservedUnitCount = knowncontracts.Sum(x => x.RealContractCount);
                        }
                        // Each real contract of a known contract reserves one unit, so more
                        // reservations than units cannot be placed.
                        if (ReservedUnitCount > newcompound.units.Count)
                            throw new InvalidOperationException("Failed: More Contracts than Units");
                        // ix runs across all known contracts. Example: counts 2 and 1 occupy units
                        // 0 and 1, then unit 2.
                        int ix = 0;
                        for (int j = 0; j < KnownContractsCount; j++)
                        {
                            KnownContract bc = knowncontracts[j];
                            for (int k = 0; k < knowncontracts[j].RealContractCount; k++)
                            {
                                Unit u = newcompound.units[ix++];
                                SimPrototype fixedprototype;
                                if (bc.Prototype == null || !prototypes.TryGetValue(bc.Prototype, out fixedprototype))
                                    throw new InvalidOperationException("Failed: Known contract has no prototype");
                                DateTime begindate = starttime;
                                // A known contract begins when the building starts, expressed as a
                                // date from the simulation start.
                                if (building.startmonth > 0)
                                    begindate = begindate.AddMonths(building.startmonth);
                                u.SetKnownContract(new SimPrototype(bc, fixedprototype, def, ii, rec, m_kou), bc, begindate);
                            }
                        }
                    }
                }
            BuildingCostList xcl = r.ItemObject<BuildingCostList>("BuildingCosts");
            if (xcl == null)
                xcl = new BuildingCostList();
            // Runs after the compound loop, so the unit count given to the cost definitions covers
            // the compounds added above.
            building.Costs = SimCosts.CreateSimCosts(xcl, new SimCostDefinitions(m_doc.buildingcostdefinitions, building.Units.Count()),ii);
        }

        /// <summary>
        /// Starts a chain at each Building, Buy, Sell or Construction node without predecessors and
        /// follows the first successor until there is none. Initialize rejects nodes with more than
        /// one successor before this runs.
        /// </summary>
        private List<List<NodeObj>> BuildLines()
        {
            List<List<NodeObj>> lines = new List<List<NodeObj>>();
            foreach (NodeObj node in m_doc.Layers[0].NodeList)
            {
                if (!m_doc.Layers[0].Predecessors(node).Any())
                {
                    if (node.SpeciesName == "Building" || node.SpeciesName == "Buy" || node.SpeciesName == "Sell" || node.SpeciesName == "Construction")
                    {
                        List<NodeObj> thisline = new List<NodeObj>();
                        NodeObj handle = node;
                        do
                        {
                            thisline.Add(handle);
                            handle = (NodeObj)m_doc.Layers[0].Successors(handle).FirstOrDefault();
                        } while (handle != null);
                        lines.Add(thisline);
                    }
                }
            }
            return lines;
        }

        /// <summary>
        /// Order matters: the InflationInventar must exist before the prototypes that take it are
        /// built. Timelines must exist before MarketPrices and inflatableprototypes are derived.
        /// ToDictionary throws on duplicate type names; prototypes with an empty type name are left
        /// out.
        /// </summary>
        public virtual void Initialize()
        {
            rec.Clear();
            timelines.Clear();
            buildings = new List<Building>();
            SimCostDefinitions scd = new SimCostDefinitions(m_doc.costdefinitions);
            if (this.m_doc.costdefinitions.Any(x => x.ClaimedForwardable > 0 && x.scale == ReferenceScale.TotalRent))
                throw new InvalidOperationException("Forwardable Costs cannot be based on total Rent");
            if (m_doc.Layers[0].NodeList.Where(x => m_doc.Layers[0].Successors(x).Count() > 1 || m_doc.Layers[0].Predecessors(x).Count() > 1).Any())
                throw new InvalidOperationException("Bifurcation of Lines not allowed. Maximum is one line in and one line out");
            ii = new InflationInventar(m_fi);
            Dictionary<string, SimPrototype> sim = this.m_doc.prototypes.Where(x => !String.IsNullOrEmpty(x.typename)).Select(x => new SimPrototype(x, scd, ii, rec, m_kou)).ToDictionary(x => x.prototype.typename);
            DebugText("Creating Units");
            foreach (List<NodeObj> line in BuildLines())
                CreateTimeline(line, sim, scd);
            state = State.stepping;
            nextyear = 0;
            this.MarketPrices = new MarketPrices(this, sim.Values);
            // Adds the prototypes of known contracts, created during CreateTimeline, so their
            // rents are inflated alongside the document prototypes.
            inflatableprototypes = sim.Values.Union(Units.Where(x => x.knownPrototype != null).Select(x => x.knownPrototype)).ToArray();
        }

        /// <summary>
        /// Creates the model on first use, runs at most one year, and marks the simulation finished
        /// when no years are left.
        /// </summary>
        public virtual void Step()
        {
            if (nextyear < 0)
                Initialize();
            if (nextyear < m_doc.SimulationYears)
                YearStep(nextyear++);
            if (nextyear >= m_doc.SimulationYears)
                state = State.finished;
        }

        /// <summary>
        /// Year 0 resets every inflation index; each later year advances them one step. Each
        /// prototype's rents are then updated to the new inflation and validated for the year.
        /// </summary>
        protected void InflationStep(int year)
        {
            if (year == 0)
            {
                foreach (var ii in this.ii.All)
                    ii.Reset();
            }
            else
            {
                foreach (var ii in this.ii.All)
                    ii.Step();
            }
            foreach (SimPrototype xp in inflatableprototypes)
            {
                if (xp.Rent != null)
                {
                    xp.Rent.UpdateInflation();
                    xp.Rent.Validate(year);
                }
                if (xp.Rent2 != null)
                {
                    xp.Rent2.UpdateInflation();
                    xp.Rent2.Validate(year);
                }
            }
        }

        /// <summary>
        /// Example: startmonth 5, endmonth 30, year 2 gives StepStart 24 and StepEnd 30, so units
        /// step six months. When StepEnd is not after StepStart, no unit steps, but the building is
        /// still valued.
        /// </summary>
        protected internal virtual void YearStep(int year)
        {
            InflationStep(year);
            m_prices.Reset();
            List<string> debuglist = new List<string>();
            debuglist = null;
            foreach (Building building in buildings)
            {
                // A building that ends exactly at year*12 was already valued at its end month in
                // the previous year, so only in year 0 is an end month of year*12 still valued.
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
                    m_prices.EvaluateBuilding(building, trm.StepEnd, debuglist);
                }
            }
            // Adds land values for timelines whose construction is running at the year's last
            // month.
            foreach (TimeLine timeline in timelines)
                m_prices.EvaluateBuildingConstruction(timeline, year * 12 + 11, debuglist);
        }

        protected Prices m_prices;

        /// <summary>
        /// Sums values over all buildings for one year. It only adds, so Reset must run before each
        /// year's evaluations.
        /// </summary>
        protected internal class Prices
        {
            public double Verkaufserloes { get; private set; }

            public double Verkehrswert { get; private set; }

            public double Verkaufswert { get; private set; }

            public double Notverkehrswert { get; private set; }

            public double Beleihungswert { get; private set; }

            public double BilanzwertGebaeude { get; private set; }

            public double BilanzwertGrundstueck { get; private set; }
            public double BilanzwertENK { get; private set; }

            public double Verkaufsnebenkosten { get; private set; }

            public double BRW { get; private set; }

            /// <summary>
            /// Values a building at the larger of its possible sale price and the timeline's BRW.
            /// At its end month with SaleAtEnd set, the value counts as realized proceeds and book
            /// values. Otherwise it adds to the market figures. dump may be null.
            /// </summary>
            public void EvaluateBuilding(Building b, int month, List<string> dump)
            {
                double postValue = b.Sale(month, dump);
                double postbrw = b.timeline.BRW(month);
                double value = Math.Max(postbrw, postValue);
                BRW += postbrw;
                // month is the step end, which equals endmonth only in the building's final year.
                if (month == b.endmonth && b.SaleAtEnd == true)
                {
                    if (b.Emergency == true)
                    {
                        Verkaufserloes += (value - b.NebenkostenVerkauf.DrawLocked() - value * b.NebenkostenRelative.DrawLocked()) * (1 - b.AbschlagNotverkauf.DrawLocked());
                    }
                    else
                    {
                        Verkaufserloes += value;
                        Verkaufsnebenkosten += b.NebenkostenVerkauf.DrawLocked() + value * b.NebenkostenRelative.DrawLocked();
                    }
                    Worth w = new Worth();
                    b.timeline.CurrentValue(b.endmonth - 1, w);
                    BilanzwertGebaeude += w.Building;
                    BilanzwertGrundstueck += w.Plot;
                    BilanzwertENK += w.Charges;
                }
                else
                {
                    Verkehrswert += value;
                    // Example: 1,000,000 − 20,000 − 1,000,000 × 0.05 = 930,000; a discount of 0.1
                    // then gives 837,000.
                    double netto = value - b.NebenkostenVerkauf.DrawLocked() - value * b.NebenkostenRelative.DrawLocked();
                    Verkaufswert += netto;
                    Notverkehrswert += netto * (1 - b.AbschlagNotverkauf.DrawLocked());
                    Beleihungswert += value * b.timeline.Beleihungssatz;
                }
                if (dump != null)
                    dump.Add(String.Format("mögl. Verkaufspreis {0}; BRW={1}, Verkehrswert {2} Beleihungswert {3}", postValue, b.timeline.BRW(month), value, value * b.timeline.Beleihungssatz));
            }

            public void EvaluateBuildingConstruction(TimeLine t, int month, List<string> dump)
            {
                foreach (var v in t.stages)
                {
                    // The start is inclusive and the end exclusive: starttime 10 with duration 14
                    // covers months 10..23. The return counts at most one running construction per
                    // timeline.
                    if (v is Construction && month >= v.starttime && month < v.starttime + v.duration) //construction is running
                    {
                        double postbrw = t.BRW(month);
                        BRW += postbrw;
                        Verkehrswert += postbrw;
                        Beleihungswert += postbrw * t.Beleihungssatz;
                        return;
                    }
                }
            }

            public void Reset()
            {
                Verkaufserloes = 0;
                Verkehrswert = 0;
                Notverkehrswert = 0;
                Beleihungswert = 0;
                Verkaufsnebenkosten = 0;
                Verkaufswert = 0;
                BilanzwertGebaeude = 0;
                BilanzwertGrundstueck = 0;
                BilanzwertENK = 0;
                BRW = 0;
            }
        }

        protected internal Prices Price
        {
            get { return m_prices; }
        }

        /// <summary>
        /// A finished simulator is re-initialized first. An unstarted one is initialized by its
        /// first Step.
        /// </summary>
        public void Run()
        {
            if (state == State.finished)
                Initialize();
            while (state != State.finished)
                Step();
        }
        

        public enum State
        {
            unstarted,
            stepping,
            finished
        }
    }
}
