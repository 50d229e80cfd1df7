// Simulation pieces the Einjahres/Incremental frames (037) and other frames assemble:
// the catalogue fluctuations, the frames' plan fluctuation, normalizer, custom
// condition and result components.
using System.Collections.Generic;
using System.Linq;
using Evdavik.Fluctuation;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Aggr;

namespace norlebex.Risiken
{
    /// <summary>Catalogue fluctuation; stays at or above zero unless the definition allows BelowZero.</summary>
    public class SimpleSchwankungBZ : SimpleFluctuation
    {
        public string Label { get; }
        private readonly bool m_belowZero;
        public SimpleSchwankungBZ(StringID<norlebex.Jitter.Fluct> name, string label, IEnumerable<IInfluence> influences, bool belowZero) : base(name, influences)
        {
            Label = label;
            m_belowZero = belowZero;
        }
        public override bool AllowNegative => m_belowZero;
    }

    /// <summary>A fluctuation split into variable shares (JAConfig Wirkungsdefinition.Shares).</summary>
    public class SharedSchwankung : SimpleSchwankungBZ
    {
        public teldarel.data.VarAnteilMengeDefinition[] Varanteile { get; }
        public SharedSchwankung(StringID<norlebex.Jitter.Fluct> name, string label, IEnumerable<IInfluence> influences, bool belowZero, teldarel.data.VarAnteilMengeDefinition[] varanteile) : base(name, label, influences, belowZero)
        {
            Varanteile = varanteile ?? new teldarel.data.VarAnteilMengeDefinition[0];
        }
    }

    /// <summary>
    /// Plan fluctuations of the frame: makes sure every alternative period applies the
    /// fluctuation set "PU" (adds the impact effect when no earlier component did), draws the
    /// planning uncertainties of the document (correlated when MitKorrelation) and realizes them
    /// on the plan positions with the variable shares.
    /// </summary>
    public class PlanschwankungenComponent : SimComponent
    {
        protected readonly bool m_mitkorrelation;
        protected FluctuationSet m_set;
        protected FluctuationImpactEffect m_impact;
        protected SchwankungsEffect m_effect;
        protected SchwankungsRealisierungMitVarAnteilen m_var;
        public PlanschwankungenComponent(bool MitKorrelation) { m_mitkorrelation = MitKorrelation; }

        public override void CreateComponent(SimSetup setup)
        {
            m_set = setup.Context.Get<FluctuationSet>(Ftx.Planungsunsicherheiten) ??
                throw new System.InvalidOperationException("Schwankungsset PU undefined");
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            var impact = ini.FindEffect<FluctuationImpactEffect>();
            if (impact == null)
                ini.AddEffect(impact = m_impact ?? (m_impact = new FluctuationImpactEffect(m_set)));
            if (m_effect == null)
            {
                var doc = setup.Context.Get<IDocument>(Evdavik.Aggr.Ctx.Document);
                var pp = doc.Get(teldarel.data.JA.PLANPARAMETER);
                m_effect = new SchwankungsEffect(m_set, new SchwankungenDocument(doc), m_mitkorrelation ? pp.Korrelation : null, string.Empty, impact);
                m_var = new SchwankungsRealisierungMitVarAnteilen(m_set, impact, new UserVarAnteile(pp));
            }
            ini.AddEffect(m_effect);
            ini.AddEffect(m_var);
        }
    }

    /// <summary>
    /// The frames' standard normalizer (rank 700): a negative cash position is turned into bank
    /// liabilities, so the balance sheet keeps no negative liquid funds.
    /// </summary>
    public class GeneralNormalizerComponent : SimComponent
    {
        public string LiquideMittel { get; set; } = "liquideMittel";
        public string Bankverbindlichkeiten { get; set; } = "verbindlichkeitenBanken";
        public override void CreateComponent(SimSetup setup) { }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            ini.Normalizer = new NegativeLiquiditaetNormalizer(LiquideMittel, Bankverbindlichkeiten) { Rank = 700 };
        }

        private sealed class NegativeLiquiditaetNormalizer : Effect
        {
            private readonly string m_limi, m_vb;
            public NegativeLiquiditaetNormalizer(string limi, string vb) { m_limi = limi; m_vb = vb; Name = "GeneralNormalizer"; }
            public override IAction CreateStagedAction(ActionCreateParam param) => param.stage == StageID.aborted ? null : new Act(param.CreateCompetence(), m_limi, m_vb);
            public override void Claim(EffectedPositions ep)
            {
                ep.Add(m_limi, op.write, 700);
                ep.Add(m_vb, op.write, 700);
            }

            private sealed class Act : IAction
            {
                private readonly Competence m_c;
                private readonly string m_limi, m_vb;
                private IPropertyAccessor<double> a_limi, a_vb;
                public Act(Competence c, string limi, string vb) { m_c = c; m_limi = limi; m_vb = vb; }
                public ICompetence Competence => m_c;
                public void Initialize(ActionParameter param)
                {
                    a_limi = param.SimTemplate.SafeAccessorOf<double>(m_limi);
                    a_vb = param.SimTemplate.SafeAccessorOf<double>(m_vb);
                }
                public void Action(ActionParameter param)
                {
                    double lm = param.simperiod[a_limi];
                    if (lm < 0)
                    {
                        param.simperiod[a_vb] = param.simperiod[a_vb] - lm;
                        param.simperiod[a_limi] = 0;
                    }
                }
            }
        }
    }
}

namespace Evdavik.Aggr
{
    /// <summary>Document member of the user's abort conditions.</summary>
    public static partial class Custom
    {
        public static readonly DocMbr<CustomConditionList> Condition = "Evdavik.CustomCondition";
        public static readonly DocMbr<CustomFormulaList> Formula = "Evdavik.CustomFormula";
    }

    /// <summary>User abort conditions: position, operator, operand (a run ends when one holds).</summary>
    [System.Serializable]
    public class CustomConditionList : List<norlebex.Risiken.LoopCondition>
    {
    }

    /// <summary>Checks each custom condition per period; a run for which one holds counts as aborted.</summary>
    public class CustomConditionComponent : SimComponent
    {
        protected readonly CustomConditionList m_conditions;
        /// <summary>Conditions prepared by derived components (e.g. 032 UniversalImpact).</summary>
        protected object[] m_validated;
        /// <summary>Effect a derived component builds; added to every alternative period when set.</summary>
        protected Effect m_effect;

        public CustomConditionComponent() : this(new CustomConditionList()) { }
        public CustomConditionComponent(CustomConditionList conditions) { m_conditions = conditions ?? new CustomConditionList(); }

        public override void CreateComponent(SimSetup setup) { }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (m_effect != null) ini.AddEffect(m_effect);
            int n = 0;
            foreach (var c in m_conditions.Where(x => !string.IsNullOrEmpty(x.position)))
            {
                var name = "CustomCondition" + (n++);
                ini.ConditionInitializer.AddCondition(new LoopConditionCheck(name, c),
                    new ConditionItemTrueAborted(new Evdavik.Sim.ResultName(name, ini.Period, ini.Alternative), setup.Loops));
            }
        }

        private sealed class LoopConditionCheck : Condition
        {
            private readonly norlebex.Risiken.LoopCondition m_c;
            public LoopConditionCheck(string name, norlebex.Risiken.LoopCondition c) { m_name = name; m_c = c; }
            public override bool Check(ActionParameter param) => m_c.Check(param.simperiod);
            public override void Claim(EffectedPositions ep) => ep.Add(m_c.position, op.R, ushort.MaxValue);
        }
    }

    /// <summary>A user formula: a position computed in the simulation from other positions.</summary>
    [System.Serializable]
    public class CustomFormula
    {
        public string name;
        public string formula;
    }

    [System.Serializable]
    public class CustomFormulaList : List<CustomFormula>
    {
    }

    /// <summary>
    /// The document's user formulas (member Custom.Formula): each becomes a formula position of
    /// the simulation template (unless the template has that position) and a requested result.
    /// </summary>
    public class CustomFormulaComponent : SimComponent
    {
        protected CustomFormula[] m_added = new CustomFormula[0];

        public override void CreateComponent(SimSetup setup)
        {
            var doc = setup.Context.Get<IDocument>(Ctx.Document);
            if (doc == null || !doc.Member.ContainsKey(Custom.Formula.ID)) return;
            var list = doc.Get(Custom.Formula) ?? new CustomFormulaList();
            m_added = list.Where(f => !string.IsNullOrEmpty(f.name) && !string.IsNullOrEmpty(f.formula) && !setup.PrepareTemplate.SimTemplate.HasTemplate(f.name)).ToArray();
            foreach (var f in m_added)
                setup.PrepareTemplate.AddTemplate(new Evdavik.Algebra.Variables.PropertyFormulaTemplate<double>(f.name, f.formula));
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            foreach (var f in m_added)
                ini.ResultInitializer.AddResult(f.name, ini);
        }
    }}
