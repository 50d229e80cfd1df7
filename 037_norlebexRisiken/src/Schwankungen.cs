// Plan fluctuations in the simulation: the planning uncertainties of a document (PU: normal and
// triangular part, limit, AR process, correlations) are drawn each plan year, the draws become the
// fluctuation factors of the set (FluctuationImpactEffect), and the factors are realized on the
// positions the fluctuations act on; the variable shares of other positions follow.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Destiny;
using Evdavik.Fluctuation;
using Evdavik.Matrix;
using Evdavik.Properties;
using Evdavik.Sim;
using norlebex.Risiken;
using teldarel.data;

namespace teldarel.data
{
    public partial class PlanParameter
    {
        /// <summary>Upper limits of the fluctuations (relative deviation, by fluctuation name; 0: none).</summary>
        public PlanBegrenzungen Begrenzungen { get; set; } = new PlanBegrenzungen();
    }

    public class PlanBegrenzungen
    {
        [XmlElement("Begrenzung")] public List<Begrenzung> Begrenzungen { get; set; } = new List<Begrenzung>();
    }

    public class Begrenzung
    {
        [XmlAttribute] public string name;
        [XmlAttribute] public double wert;
    }
}

namespace Evdavik.Aggr
{
    /// <summary>The uncertainties of one plan year by fluctuation name.</summary>
    public class Schwankungen : Dictionary<string, IPlanungsunsicherheit>
    {
        public Schwankungen() : base(StringComparer.OrdinalIgnoreCase) { }
    }

    public partial class SchwankungenDocument
    {
        /// <summary>The uncertainties of plan year `year` that draw anything (a normal or a valid triangular part).</summary>
        public virtual Schwankungen Normal(int year)
        {
            var s = new Schwankungen();
            foreach (var name in PlanParameter.Planungsunsicherheiten.Select(x => x.name).Where(n => !string.IsNullOrEmpty(n)).Distinct())
            {
                var pu = PlanungsunsicherheitenI(StringID<norlebex.Jitter.Fluct>.Create(name), year, year + 1, false)[year];
                if ((pu.Normal ?? 0) > 0 || (pu.Dreieck?.IsValid ?? false))
                    s[name] = pu;
            }
            return s;
        }
    }

    /// <summary>The variable shares of the plan parameters: positive ones, for falling values the negative ones when asymmetric.</summary>
    public class UserVarAnteile
    {
        private readonly PlanParameter m_pp;
        public UserVarAnteile(PlanParameter planparameter) { m_pp = planparameter; }

        /// <summary>Share of the position that follows a fluctuation factor (rising: factor >= 1).</summary>
        public double this[StringID<VarAnteil> name, bool steigend]
            => ((!steigend && m_pp.UseNegVariablerAnteil ? m_pp.NegVariableAnteile : m_pp.PosVariableAnteile)?[name]) ?? 0.0;
    }

    /// <summary>
    /// Draws the plan fluctuations of a document: one random factor per fluctuation of the set
    /// with an uncertainty ("&lt;set&gt;_&lt;fluctuation&gt;&lt;suffix&gt;_X", per plan year,
    /// correlated by the matrix) and hands it to the fluctuation impact effect as the factor of
    /// that fluctuation, valid in the alternatives this effect is part of.
    /// </summary>
    public class SchwankungsEffect : Effect
    {
        protected readonly FluctuationSet m_set;
        protected readonly SchwankungenDocument m_doc;
        protected readonly SparseMatrix m_korrelation;
        protected readonly string m_suffix;
        protected readonly FluctuationImpactEffect m_impact;
        private readonly List<(string fluct, PUDraw draw)> m_draws = new List<(string, PUDraw)>();
        private HashSet<int> m_alternatives;

        public SchwankungsEffect(FluctuationSet ss, SchwankungenDocument doc, Korrelationen korrelation, string suffix, FluctuationImpactEffect cs)
            : this(ss, doc, ToMatrix(korrelation), suffix, cs) { }

        public SchwankungsEffect(FluctuationSet ss, SchwankungenDocument doc, SparseMatrix korrelation, string suffix, FluctuationImpactEffect cs)
        {
            m_set = ss; m_doc = doc; m_korrelation = korrelation; m_suffix = suffix ?? string.Empty; m_impact = cs;
            Name = "Schwankungen" + m_suffix;
            var planjahre = Math.Max(1, doc.Planungen?.Length ?? 1);
            var jahre = Enumerable.Range(0, planjahre).Select(doc.Normal).ToArray();
            var grenzen = doc.PlanParameter?.Begrenzungen?.Begrenzungen ?? new List<Begrenzung>();
            foreach (var fluct in ss.Definition.Alle)
            {
                var name = fluct.Name.Name;
                if (!jahre.Any(j => j.ContainsKey(name))) continue;
                var pus = jahre.Select(j => j.TryGetValue(name, out var pu) ? pu : null).ToArray();
                var grenze = grenzen.FirstOrDefault(b => string.Equals(b.name, name, StringComparison.OrdinalIgnoreCase))?.wert ?? 0;
                var draw = new PUDraw(pus, grenze);
                m_draws.Add((name, draw));
                var source = ss.setname + "_" + name + m_suffix;
                cs?.AddImpact(FluctuationImpact.Create(fluct.Name, new IElast[] { new norlebex.Jitter.RFSimElast1(source, RFElastStyle.Quot, 1d) },
                    alt => m_alternatives == null || m_alternatives.Contains(alt)));
            }
        }

        static SparseMatrix ToMatrix(Korrelationen k)
        {
            if (k == null) return null;
            var m = new SparseMatrix();
            foreach (var e in k.Werte.Where(e => e.wert != 0)) m[e.a, e.b] = e.wert;
            return m;
        }

        public override void Initialize(Initializer ini)
        {
            if (ini.action == IniAction.Permutation && ini.Alternative == null)
            {
                var ki = m_korrelation == null || m_draws.Count < 2 ? null
                    : new KorrelationInitializer2(m_set.setname + m_suffix, m_korrelation, m_draws.Select(d => d.fluct).ToArray());
                if (ki?.Correlation != null)
                    ini.destiny.RegisterA(ki.Correlation, Evdavik.Destiny.Destiny.DrawingType.PerPeriod, AllocationType.Drawing, m_set.setname + m_suffix + "-Korrelation");
                foreach (var (fluct, draw) in m_draws)
                {
                    var index = ini.destiny.RegisterA(draw, Evdavik.Destiny.Destiny.DrawingType.PerPeriod, AllocationType.Drawing, m_set.setname + "_" + fluct + m_suffix + "_X");
                    ki?.CreateKorrelation(fluct, ini.destiny, index);
                }
            }
            // the factors count in the alternatives whose periods hold this effect
            if (ini.Alternative != null)
                (m_alternatives ?? (m_alternatives = new HashSet<int>())).Add(ini.alt);
        }

        public override IAction CreateStagedAction(ActionCreateParam param) => null;

        /// <summary>
        /// The factor of one fluctuation: (1 + sd * z) * (1 + triangle), z standard normal (AR(1)
        /// over the years, or the correlated normal), limited to 1 + limit; the uncertainty of the
        /// period's plan year (the last one for later years).
        /// </summary>
        private sealed class PUDraw : IAllocator, ISampleBufferProvider
        {
            private readonly IPlanungsunsicherheit[] m_pu;
            private readonly double m_grenze;
            private readonly StandardNormalDistribution m_normal = new StandardNormalDistribution();
            private readonly StandardUniformDistribution m_uniform = new StandardUniformDistribution();
            [ThreadStatic] private static Dictionary<PUDraw, double> t_z;

            public PUDraw(IPlanungsunsicherheit[] pu, double grenze) { m_pu = pu; m_grenze = grenze; }
            public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;
            public AllocationType AllocationType => AllocationType.Drawing | AllocationType.Modifying | AllocationType.InputNormal;

            public AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp)
                => type.HasFlag(AllocationType.Drawing)
                    ? new AllocationSkill(AllocationType.Drawing, d => d[Index] = Faktor(d, m_normal.Draw()))
                    : new AllocationSkill(AllocationType.Modifying | AllocationType.InputNormal, d => d[Index] = Faktor(d, d[Index]));

            private double Faktor(IDispensation d, double e)
            {
                var pu = m_pu[Math.Max(0, Math.Min(d.Period, m_pu.Length - 1))];
                var last = t_z ?? (t_z = new Dictionary<PUDraw, double>());
                var a = pu?.ARParameter?.A1 ?? 0;
                var z = d.Period > 0 && a != 0 && last.TryGetValue(this, out var prev) ? a * prev + Math.Sqrt(Math.Max(0, 1 - a * a)) * e : e;
                last[this] = z;
                if (pu == null) return 1;
                var f = 1 + (pu.Normal ?? 0) * z;
                var t = pu.Dreieck;
                if (t != null && t.IsValid)
                {
                    double u = m_uniform.Draw(), w = t.maximum - t.minimum, fc = (t.normal - t.minimum) / w;
                    f *= 1 + (u < fc ? t.minimum + Math.Sqrt(u * w * (t.normal - t.minimum)) : t.maximum - Math.Sqrt((1 - u) * w * (t.maximum - t.normal)));
                }
                var grenze = pu.Begrenzung ?? m_grenze;
                return grenze > 0 ? Math.Min(f, 1 + grenze) : f;
            }

            public ISampler CreateBuffer(ICompetence cp) => new SimpleSampler(new Competence() { thread = cp.thread });
            public SamplerStyle StyleOfSampler => SamplerStyle.SimpleDouble;
        }
    }

    /// <summary>
    /// Realizes the fluctuation factors of the set on the plan: each target position of a
    /// fluctuation is multiplied by 1 + Faktor * (factor - 1), each position with a variable share
    /// of the fluctuation by 1 + share * (factor - 1). Only fluctuations with an impact in the
    /// alternative count; with a competence only in its alternative.
    /// </summary>
    public class SchwankungsRealisierungMitVarAnteilen : Effect
    {
        protected readonly FluctuationSet m_set;
        protected readonly FluctuationImpactEffect m_impact;
        protected readonly UserVarAnteile m_varanteile;
        protected readonly Competence m_competence;
        private (IFluctuation fluct, string position, double faktor, StringID<VarAnteil> anteil)[] m_ziele;

        public SchwankungsRealisierungMitVarAnteilen(FluctuationSet ss, FluctuationImpactEffect cs, UserVarAnteile varanteile, Competence competence = null)
        {
            m_set = ss; m_impact = cs; m_varanteile = varanteile; m_competence = competence;
            Name = "SchwankungsRealisierung";
        }

        public override void Initialize(Initializer ini)
        {
            if (ini.action != IniAction.LinkStart || m_ziele != null) return;
            var ziele = new List<(IFluctuation, string, double, StringID<VarAnteil>)>();
            foreach (var f in m_set.Definition.Alle)
            {
                foreach (var i in f.Influences)
                    ziele.Add((f, i.TargetPosition.Name, (i.TargetPosition as WirkungsPosition)?.Faktor ?? 1.0, null));
                if (f is SharedSchwankung sh)
                    foreach (var va in sh.Varanteile.Where(v => v.name != null && ini.SimTemplate.HasTemplate(v.name.Name)))
                        ziele.Add((f, va.name.Name, 0.0, va.name));
            }
            m_ziele = ziele.ToArray();
        }

        public override void Claim(EffectedPositions ep)
        {
            base.Claim(ep);
            foreach (var z in m_ziele ?? new (IFluctuation, string, double, StringID<VarAnteil>)[0])
                ep.Add(z.position, op.write, Rank);
        }

        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            if (param.stage == StageID.aborted || (m_competence != null && m_competence.Alternative != param.alternative)) return null;
            var c = param.CreateCompetence();
            var ziele = m_ziele.Where(z => m_impact.AnyImpactForAlternative(z.fluct.Name, c)).ToArray();
            return ziele.Length == 0 ? null : new Realisierung(this, c, ziele);
        }

        private sealed class Realisierung : IAction
        {
            private readonly SchwankungsRealisierungMitVarAnteilen m_e;
            private readonly Competence m_c;
            private readonly (IFluctuation fluct, string position, double faktor, StringID<VarAnteil> anteil)[] m_ziele;
            private IPropertyAccessor<double>[] m_faktor, m_position;

            public Realisierung(SchwankungsRealisierungMitVarAnteilen e, Competence c, (IFluctuation, string, double, StringID<VarAnteil>)[] ziele) { m_e = e; m_c = c; m_ziele = ziele; }
            public ICompetence Competence => m_c;

            public void Initialize(ActionParameter param)
            {
                m_faktor = m_ziele.Select(z => m_e.m_impact.AccessorOf(param.SimTemplate, z.fluct.Name.ID)).ToArray();
                m_position = m_ziele.Select(z => param.SimTemplate.SafeAccessorOf<double>(z.position)).ToArray();
            }

            public void Action(ActionParameter param)
            {
                var p = param.simperiod;
                for (int i = 0; i < m_ziele.Length; i++)
                {
                    var f = m_faktor[i][p];
                    var anteil = m_ziele[i].anteil == null ? m_ziele[i].faktor : m_e.m_varanteile[m_ziele[i].anteil, f >= 1];
                    if (anteil != 0 && f != 1)
                        m_position[i][p] = m_position[i][p] * (1 + anteil * (f - 1));
                }
            }
        }
    }
}
