/*
 * Searches, for each change position (X), the value that brings the target positions (Y) to their
 * target values, and collects the results per position and period. A FunctionFactory turns each
 * change position into a target function through a ZFactory, and picks a kg-bound setter where the
 * position is not uniquely writable. SetCurrentPeriod must run before Process: it fixes the search
 * bound Max, hands the period to the functions and sets each target's Y tolerance.
 * RatingImpactMultiYear walks the periods in order and carries each period's found X, or the
 * original value, into the next. For each period it stores the valid result closest to the
 * original.
 */
using System.Collections.Generic;
using System.Linq;
using System;
using Evdavik.Algebra.Collections;
using static Evdavik.Aggr.ZielwertSuche;
using Evdavik.Properties;
using Evdavik.Collections;
using teldarel.data;

namespace norlebex.Risiken.Zielwert;

public abstract class RatingImpact
{
    public class FunctionFactory
    {
        protected readonly Evdavik.Aggr.KorrelatedGrowth m_kg;
        protected readonly norlebex.Massnahmen.JAAusgleich m_ausgleich;
        protected readonly ZFactory factory;

        public FunctionFactory(ZFactory factory, Evdavik.Aggr.KorrelatedGrowth kg, norlebex.Massnahmen.JAAusgleich ausgleich)
        {
            this.factory = factory ?? throw new ArgumentNullException();
            m_ausgleich = ausgleich ?? throw new ArgumentNullException();
            m_kg = kg;
        }

        public virtual IZielwertfunction CreateFunction(Evdavik.IDType<Evdavik.Properties.Prop> AenderungX) => factory.CreateFunction((string)AenderungX, SX(AenderungX), m_ausgleich);

        protected SetXValue SX(Evdavik.IDType<Evdavik.Properties.Prop> AenderungX)
        {
            // When m_kg reports the position as not uniquely writable, the setter is a SetXValueKG
            // bound to m_kg; otherwise it is a plain SetXValue.
            if (!m_kg.UniqueWritablePosition(AenderungX, true)) return new SetXValueKG(AenderungX, m_kg);
            return new SetXValue();
        }
    }

    public class FunctionFactoryFixedYear : RatingImpact.FunctionFactory
    {
        private readonly teldarel.data.Jahresabschluss[] provider;

        public FunctionFactoryFixedYear(ZFactory factory, Evdavik.Aggr.KorrelatedGrowth kg, norlebex.Massnahmen.JAAusgleich ausgleich, teldarel.data.Jahresabschluss[] provider) : base(factory, kg, ausgleich) => this.provider = provider;

        public override IZielwertfunction CreateFunction(Evdavik.IDType<Evdavik.Properties.Prop> AenderungX) => factory.CreateFunctionFixedYear((string)AenderungX, SX(AenderungX), m_ausgleich, provider);
    }

    protected readonly AutoDictionary<string, ResultOneÄnderungspositionAllPeriods> m_results;
    protected readonly Aenderungspositionen aenderungspositionen;
    public readonly IZielwertfunction[] m_impactfunctions;

    public IReadOnlyDictionary<string, ResultOneÄnderungspositionAllPeriods> Results => m_results;
    public int FirstPeriod { get; }
    public ImpactPeriod currentPeriod { get; private set; }

    private readonly ZFactory m_factory;

    protected RatingImpact(ZFactory zf, RatingImpact.FunctionFactory factory, int firstperiod, int periods, Aenderungspositionen positionen = null)
    {
        m_factory = zf;
        FirstPeriod = firstperiod;
        // Result entries are created on first access, each with one slot per period, and their
        // keys ignore case.
        m_results = new AutoDictionary<string, ResultOneÄnderungspositionAllPeriods>(name => new ResultOneÄnderungspositionAllPeriods(name, periods), StringComparer.OrdinalIgnoreCase);

        aenderungspositionen = positionen ?? new Aenderungspositionen();
        // Functions are built in the order of Positionen, so index i in both arrays refers to the
        // same change position, which ProcessAll relies on.
        m_impactfunctions = aenderungspositionen.Positionen.Select(x => factory.CreateFunction(x.MemberName)).ToArray();
    }

    public SetXValue XValueSetter(string key)
    {
        // The key is matched with ordinal string equality, unlike the result dictionary, which
        // ignores case.
        return (m_impactfunctions.FirstOrDefault(x => x.AenderungspositionX == key) as BaseImpactFunction).SX;
    }

    protected void SetCurrentPeriod(ImpactPeriod period)
    {
        currentPeriod = period;
        // The search bound is ten times the larger of the original "umsatz" and "bilanzsummeaktiv"
        // values; for example, 200 and 500 give a Max of 5000.
        Max = Math.Max(period.original["umsatz"], period.original["bilanzsummeaktiv"]) * 10;
        foreach (var iff in m_impactfunctions.OfType<BaseImpactFunction>()) iff.SetCurrentPeriod(period);
        foreach (ZLimitedPosition zielposition in m_factory.Positions)
        {
            double yw = period.original[zielposition.Position];
            // A zero original Y gets tolerance 1; otherwise the tolerance is one ten-thousandth of
            // its magnitude, so -25000 gives 2.5.
            zielposition.ToleranceY = yw == 0 ? 1 : Math.Abs(yw) / 10000;
        }
    }

    public virtual void ProcessAll()
    {
        m_results.Clear();
        for (int i = 0; i < m_impactfunctions.Length; i++) Process(0, aenderungspositionen.Positionen[i], m_impactfunctions[i]);
    }

    public double Max { get; protected set; }

    public void Process(string xname)
    {
        Aenderungsposition pos = aenderungspositionen.Positionen.FirstOrDefault(x => x.MemberName == xname);
        IZielwertfunction fn = m_impactfunctions.FirstOrDefault(x => x.AenderungspositionX == xname);
        Process(0, pos, fn);
    }

    public ResultOneÄnderungspositionOnePeriod Process(int period, Aenderungsposition pos, IZielwertfunction fn)
    {
        if (pos == null || fn == null) throw new InvalidOperationException();
        // A NaN bound skips the search and returns null, and nothing is stored.
        if (double.IsNaN(Max)) return null;
        // The search starts from the original X value and stays within [0, Max], or within [-Max,
        // Max] when the position allows negative values; its result passes through the overridable
        // Save.
        return Save(period, new FinderUnstetig(pos.MemberName, currentPeriod.original[pos.MemberName], pos.AllowNegative ? -Max : 0, Max, m_factory, fn).Result);
    }

    /// <summary>
    /// Stores the result in the period slot of the position's entry and returns the stored object,
    /// so a subclass can store a derived result instead.
    /// </summary>
    protected virtual ResultOneÄnderungspositionOnePeriod Save(int period, ResultOneÄnderungspositionOnePeriod RÄP) => m_results[RÄP.AenderungsPosition].Periods[period] = RÄP;

    /// <summary>
    /// Restores the working year from the untouched original values.
    /// </summary>
    public virtual void Reset() => (currentPeriod.jahr as ICopyFrom).CopyFrom(currentPeriod.original);

    protected class ComputeZiel : ICompute, IVariable
    {
        public string y, x;
        public PropertyProvider jahr;

        /// <summary>
        /// The target is the y property of jahr, and the variable reads and writes its x property.
        /// </summary>
        double ICompute.ComputeTarget(IVariable @var) => jahr[y];

        double IVariable.Variable
        {
            get => jahr[x];
            set => jahr[x] = value;
        }
    }
}

public class RatingImpactMultiYear : RatingImpact
{
    public class RPA : ResultOneÄnderungspositionOnePeriod
    {
        public ZLimitedPosition XPosition { get; private set; }
        public double XValue { get; private set; }
        public KeyValuePair<string, double>[] AllValues { get; private set; }

        public RPA(ResultOneÄnderungspositionOnePeriod impact) : base(impact.AenderungsPosition, impact.OrgValue, impact.Results) => SmallestValidChange(impact);

        /// <summary>
        /// Among the valid results, keeps the one whose X is nearest the original value; for
        /// example, an original of 100 with candidates 90 and 120 picks 90. Without any valid
        /// result XValue stays NaN and XPosition and AllValues stay unset. Equal distances keep the
        /// first key.
        /// </summary>
        private void SmallestValidChange(ResultOneÄnderungspositionOnePeriod impact)
        {
            double change = double.MaxValue;
            XValue = double.NaN;
            foreach (ZLimitedPosition key in impact.Keys)
            {
                ZPoint res = impact[key];
                if (res != null && res.IsValid)
                {
                    // find zielwert closest to orginal value
                    double dif = Math.Abs(res.X - impact.OrgValue);
                    if (dif < change)
                    {
                        change = dif;
                        AllValues = res.AllYValues;
                        XValue = res.X;
                        XPosition = key;
                    }
                }
            }
        }
    }

    protected readonly ImpactPeriod[] periods;
    protected readonly bool m_kumulative;

    public RatingImpactMultiYear(ZFactory zf, int firstperiod, ImpactPeriod[] periods, RatingImpact.FunctionFactory factory, bool kumulative, Aenderungspositionen positionen = null) : base(zf, factory, firstperiod, periods.Length, positionen)
    {
        this.periods = periods;
        m_kumulative = kumulative;
        // Starting on the first period sets Max and the tolerances, so Process can run right after
        // construction; periods must not be empty.
        SetCurrentPeriod(periods[0]);
    }

    public int Periods => periods.Length;
    public DateTime Label(int period) => periods[period].jahr.get_ItemObject<DateTime>("stichtag");

    public void SetCurrentPeriod(int Period) => SetCurrentPeriod(periods[Period]);

    /// <summary>
    /// Wraps each result in an RPA, which the multi-year ProcessAll reads back through its cast.
    /// </summary>
    protected override ResultOneÄnderungspositionOnePeriod Save(int period, ResultOneÄnderungspositionOnePeriod RÄP) => m_results[RÄP.AenderungsPosition].Periods[period] = new RPA(RÄP);

    public override void ProcessAll()
    {
        m_results.Clear();
        for (int idxImpact = 0; idxImpact < m_impactfunctions.Length; idxImpact++)
        {
            IZielwertfunction fn = m_impactfunctions[idxImpact];
            var aenderungsposition = aenderungspositionen.Positionen[idxImpact];
            RPA impact = null;
            for (int period = 0; period < periods.Length; period++)
            {
                // Before the next period is set, the function's X becomes the previous period's
                // found X when cumulative, and otherwise its original value. A null previous
                // result skips this step.
                if (impact != null) (fn as BaseImpactFunction).SetValue(m_kumulative ? impact.XValue : impact.OrgValue);
                SetCurrentPeriod(period);
                impact = Process(period, aenderungsposition, fn) as RPA;
            }
        }
    }
}
