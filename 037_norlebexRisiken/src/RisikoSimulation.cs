using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Destiny;
using Evdavik.Distribution;
using Evdavik.Properties;
using Evdavik.Sim;
using Int = Evdavik.Int<Evdavik.Destiny.Dispenser>;

// The simulation chain of the risk catalogue: inventory risks are converted into simulation risks
// (one per loss scenario), kept in the warehouse, registered as random losses and, each simulated
// year, booked (after insurance) on the positions they act on.
namespace norlebex.Risiken
{
    /// <summary>A loss distribution that names the positions it acts on.</summary>
    public class SchadenMitWirkung : ISchadensverteilung
    {
        public readonly RisikoWirkung[] wirkung;
        public IAllocator Allocator { get; }
        public IDistribution Distribution { get; }

        public SchadenMitWirkung(IAllocator allocator, params RisikoWirkung[] wirkung)
        {
            var s = new Schaden(allocator);
            Allocator = s.Allocator;
            Distribution = s.Distribution;
            this.wirkung = wirkung ?? new RisikoWirkung[0];
        }
    }

    /// <summary>One inventory risk with the simulation risks it was converted into.</summary>
    public class ConvertedRisk
    {
        public readonly teldarel.data.Risiko Original;
        public readonly SimRisiko[] risiken;
        public ConvertedRisk(teldarel.data.Risiko original, SimRisiko[] risiken) { Original = original; this.risiken = risiken ?? new SimRisiko[0]; }
    }

    /// <summary>The inventory risks before insurance, each converted once.</summary>
    public class RisikenVorVersicherung
    {
        protected readonly List<ConvertedRisk> m_converted;

        public RisikenVorVersicherung(IEnumerable<teldarel.data.Risiko> inventar, IRiskConverter converter)
        {
            m_converted = inventar.Select(r => new ConvertedRisk(r, converter.Convert(r))).ToList();
        }

        public int Count => m_converted.Count;
        public ConvertedRisk this[int index] => m_converted[index];
        public teldarel.data.Risiko Original(int index) => m_converted[index].Original;
        public IEnumerable<SimRisiko> Risiken() => m_converted.SelectMany(c => c.risiken);
        public IEnumerable<ConvertedRisk> ConvertedRisiken() => m_converted;
    }

    /// <summary>
    /// Converts an inventory risk: every loss scenario (Schaden) becomes a simulation risk that
    /// occurs with its probability and then draws its amount; with SzenarioHandling.MaximumOnly
    /// the scenarios are dependent and only the largest one occurring counts.
    /// </summary>
    public abstract class RiskConverter : IRiskConverter
    {
        protected readonly Central m_central;
        protected RiskConverter(Central central) { m_central = central; }

        protected abstract ISchadensverteilung Schaden(IAllocator allocator, teldarel.data.Risiko risiko);

        protected static IDistribution Verteilung(teldarel.data.Schaden s)
        {
            IDistribution d = s.Damage.IsFix ? new Constant(s.Damage.FixedValue) : s.Damage.CreateDistribution();
            return OccurenceDistribution.Create(d, s.Wahrscheinlichkeit, 0.0);
        }

        public SimRisiko[] Convert(teldarel.data.Risiko risiko)
        {
            var schaeden = (risiko.schaeden ?? new List<teldarel.data.Schaden>()).Where(s => s.HatSchaden).ToList();
            if (schaeden.Count == 0) return new SimRisiko[0];
            var common = new UserRisk(risiko.bezeichnung(), risiko.id);
            if (risiko.Handling == teldarel.data.Risiko.SzenarioHandling.MaximumOnly && schaeden.Count > 1)
            {
                var sorted = schaeden.OrderBy(s => s.Quantil(0.5)).Select(Verteilung).ToArray();
                return new SimRisiko[] { new RisikoEinzelnOhneVersicherung(Schaden(new AbhaengigeSchaeden(sorted), risiko), 0) { Common = common } };
            }
            return schaeden.Select((s, i) => (SimRisiko)new RisikoEinzelnOhneVersicherung(Schaden(new GenericAllocator(Verteilung(s)), risiko), i) { Common = common }).ToArray();
        }
    }

    /// <summary>Losses act on the positions the risk names (WirkungAuf), else on the risk position.</summary>
    public class RiskConverterMitWirkung : RiskConverter
    {
        public RiskConverterMitWirkung(Central central) : base(central) { }
        protected override ISchadensverteilung Schaden(IAllocator allocator, teldarel.data.Risiko risiko)
            => risiko.WirkungAuf != null && risiko.WirkungAuf.Length > 0 ? new SchadenMitWirkung(allocator, risiko.WirkungAuf) : new Evdavik.Distribution.Schaden(allocator);
    }

    /// <summary>All losses act on the risk position (single-risk simulation).</summary>
    public class RiskConverterOhneWirkung : RiskConverter
    {
        public RiskConverterOhneWirkung(Central central) : base(central) { }
        protected override ISchadensverteilung Schaden(IAllocator allocator, teldarel.data.Risiko risiko) => new Evdavik.Distribution.Schaden(allocator);
    }

    /// <summary>A foreign-currency balance: a normal gain/loss around zero.</summary>
    public class RisikoFremdwährung : RisikoEinzelnOhneVersicherung
    {
        public readonly double ARParam;
        public readonly double Betrag;

        public RisikoFremdwährung(string name, string id, ISchadensverteilung schaden, double arparam, double betrag) : base(schaden, 0)
        {
            Common = new UserRisk(name, id);
            ARParam = arparam;
            Betrag = betrag;
        }

        public override void Dump(IndentedTextWriter writer) => writer.WriteLine("Fremdwährung {0}: Betrag {1}, Zufallszahl: #{2}", Common.Label, Betrag, m_index);
    }

    /// <summary>All simulation risks of a run.</summary>
    public class RiskWarehouse
    {
        protected readonly List<SimRisiko> m_risiken = new List<SimRisiko>();
        protected readonly IRiskConverter m_converter;

        public RiskWarehouse(IEnumerable<ConvertedRisk> converted, IRiskConverter converter)
        {
            m_converter = converter;
            m_risiken.AddRange(converted.SelectMany(c => c.risiken));
        }

        public RiskWarehouse(IEnumerable<teldarel.data.Risiko> risiken, IRiskConverter converter)
        {
            m_converter = converter;
            m_risiken.AddRange(risiken.SelectMany(r => converter.Convert(r)));
        }

        public IEnumerable<SimRisiko> Risiken => m_risiken;
        public bool IsEmpty => m_risiken.Count == 0;
        public void Add(RiskWarehouse other) => m_risiken.AddRange(other.m_risiken);
        public void AddRange(IEnumerable<SimRisiko> risiken) => m_risiken.AddRange(risiken);

        /// <summary>The prepared impacts of the risks valid in that period and alternative.</summary>
        public IEnumerable<PrepareRiskImpact> Impacts(int period, int alternative)
            => m_risiken.Where(r => r.Common == null || r.Common.Valid(period, alternative)).SelectMany(r => r.PrepareImpact());

        public void OnRegisterAdder(PrepareAdderList al)
        {
            foreach (var r in m_risiken)
                foreach (var i in r.PrepareImpact())
                    i.OnRegisterAdder(al);
        }

        public void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine("Risikolager: {0} Risiken", m_risiken.Count);
            ++writer.Indent;
            foreach (var r in m_risiken) r.Dump(writer);
            --writer.Indent;
        }
    }

    /// <summary>
    /// The positions a risk's loss is booked on (its effects, else the risk position), registered
    /// as adders before the run.
    /// </summary>
    public class PrepareRiskImpact : IPrepareAdder
    {
        public readonly SimRisiko Risiko;
        public Int Randomindex { get; set; }
        protected readonly RisikoWirkung[] m_wirkung;
        protected Int<Adder>[] m_adder;

        public PrepareRiskImpact(SimRisiko risiko, Int randomindex, RisikoWirkung[] wirkung)
        {
            Risiko = risiko;
            Randomindex = randomindex;
            m_wirkung = wirkung != null && wirkung.Length > 0 ? wirkung
                : new[] { new RisikoWirkung(SimRisiko.Risikoposition?.Invoke()?.Name ?? teldarel.data.Risikoinventar.Risikoposition, 1.0, ImpactType.add) };
        }

        public Impact CreateImpact(Competence competence, InsuranceApplicator insurance) => Risiko.CreateImpact(competence, this, Randomindex, insurance);

        public void OnRegisterAdder(PrepareAdderList al)
        {
            m_adder = m_wirkung.Select(w => al.Register(GenericPosition.Create(w.position))).ToArray();
        }

        public IEnumerable<string> ModifiedPositions() => m_wirkung.Select(w => w.position);

        public IAdder CreateAdder(int thread) => new RiskAdder(m_adder, m_wirkung.Select(w => w.weight).ToArray());

        public void Dump(IndentedTextWriter writer) => writer.WriteLine("Zufallszahl #{0} -> {1}", Randomindex, string.Join(", ", ModifiedPositions()));

        /// <summary>Books a loss, weighted, on the adders of one thread.</summary>
        private sealed class RiskAdder : IAdder
        {
            private readonly Int<Adder>[] m_index;
            private readonly double[] m_weight;
            private Adder[] m_adder;
            public RiskAdder(Int<Adder>[] index, double[] weight) { m_index = index; m_weight = weight; }
            public void Initialize(AdderList al) => m_adder = m_index.Select(i => al[i]).ToArray();
            public void Add(double value)
            {
                for (int i = 0; i < m_adder.Length; i++) m_adder[i].summand += m_weight[i] * value;
            }
        }
    }

    /// <summary>The loss of one risk in one thread, booked on its positions each simulated year.</summary>
    public abstract class Impact
    {
        protected readonly IAdder m_adder;
        protected readonly Int m_randomindex;
        public readonly Competence Competence;

        protected Impact(IAdder adder, Int randomindex, Competence competence)
        {
            m_adder = adder;
            m_randomindex = randomindex;
            Competence = competence;
        }

        public void Initialize(AdderList al, ActionParameter ini) => m_adder.Initialize(al);

        /// <summary>The drawn loss of this year.</summary>
        protected virtual double Schaden(ActionParameter param) => ((IDispensation)param)[m_randomindex];

        public virtual void SchaedenAufPositionen(ActionParameter param)
        {
            double s = Schaden(param);
            if (s != 0.0) m_adder.Add(s);
        }
    }

    /// <summary>One loss per draw, no insurance.</summary>
    public class EffectiverSingleSchaden : Impact
    {
        public EffectiverSingleSchaden(IAdder adder, Int randomindex, Competence competence) : base(adder, randomindex, competence) { }
    }

    /// <summary>Several losses per draw (their sum is drawn), no insurance.</summary>
    public class EffectiverMultiSchaden : Impact
    {
        public EffectiverMultiSchaden(IAdder adder, Int randomindex, Competence competence) : base(adder, randomindex, competence) { }
    }

    /// <summary>One loss per draw, reduced by the insurances covering the risk.</summary>
    public class EffectiverVersicherterSingleSchaden : Impact
    {
        protected readonly InsuranceApplicator m_insurance;
        public EffectiverVersicherterSingleSchaden(InsuranceApplicator insurance, IAdder adder, Int randomindex, Competence competence) : base(adder, randomindex, competence) { m_insurance = insurance; }
        protected override double Schaden(ActionParameter param) => m_insurance.Apply(base.Schaden(param));
    }

    /// <summary>Several losses per draw; the insurances apply to the year's sum.</summary>
    public class EffectiverVersicherterMultiplerSchaden : EffectiverVersicherterSingleSchaden
    {
        public EffectiverVersicherterMultiplerSchaden(InsuranceApplicator insurance, IAdder adder, Int randomindex, Competence competence) : base(insurance, adder, randomindex, competence) { }
    }
}
