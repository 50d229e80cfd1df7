// Components the valuation/holding/restructuring frames (084, 042, 077, 026) add:
// custom probabilities and trigger, fixed-asset roll-forward, the AC parameters and the
// abort condition, the risk-factor conditions and the forecast check.
using System.Collections.Generic;
using System.Linq;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
    public static partial class Custom
    {
        /// <summary>Document member of the user's probability questions (condition on a position per period).</summary>
        public static readonly DocMbr<CustomProbabilities> Probability = "Evdavik.CustomProbability";

        /// <summary>Template position a user formula sets when the trigger fires (0/1).</summary>
        public static class Trigger
        {
            public const string Name = "Trigger";
        }
    }

    /// <summary>User probability questions: position, operator, operand.</summary>
    [System.Serializable]
    public class CustomProbabilities : List<norlebex.Risiken.LoopCondition>
    {
    }

    /// <summary>1 when the condition holds in the simulated year, else 0 (its mean is the probability).</summary>
    public class LoopConditionIndicator : IValueSource<double>
    {
        private readonly norlebex.Risiken.LoopCondition m_c;
        public LoopConditionIndicator(string name, norlebex.Risiken.LoopCondition c) { Name = name; m_c = c; }
        public string Name { get; }
        public double GetValue(ActionParameter param) => m_c.Check(param.simperiod) ? 1.0 : 0.0;
        public void Initialize(ActionParameter param) { }
        public void Claim(EffectedPositions ep) => ep.Add(m_c.position, op.R, ushort.MaxValue);
        public IValueSource<double> Clone() => new LoopConditionIndicator(Name, m_c);
    }

    /// <summary>Per period and alternative: the probability ("CustomProbability&lt;n&gt;", mean of 0/1) of each user condition.</summary>
    public class CustomProbabilityComponent : SimComponent
    {
        private readonly CustomProbabilities m_list;
        public CustomProbabilityComponent(CustomProbabilities list) { m_list = list ?? new CustomProbabilities(); }
        public override void CreateComponent(SimSetup setup) { }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            int n = 0;
            foreach (var c in m_list.Where(x => !string.IsNullOrEmpty(x.position)))
            {
                string name = "CustomProbability" + (n++);
                ini.ResultInitializer.AddResult(new ResultRequest(name, ini.Period, ini.Alternative)
                {
                    Source = new LoopConditionIndicator(name, c),
                    Field = { Results = ResultType.Mittelwert, ReverseNiveau = false }
                });
            }
        }
    }

    /// <summary>Requests the result of the trigger position (its mean is how often it fired).</summary>
    public class TriggerComponent : SimComponent
    {
        public override void CreateComponent(SimSetup setup) { }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini) =>
            ini.ResultInitializer.AddResult(new ResultRequest(Custom.Trigger.Name, ini) { Field = { Results = ResultType.Mittelwert, ReverseNiveau = false } });
    }

    /// <summary>Fixed assets roll forward: sachanlagen = last year's + investitionen - abschreibungen.</summary>
    public class EffectSachanlagen : Effect
    {
        public const string Sachanlagen = "sachanlagen", Investitionen = "investitionen", Abschreibungen = "abschreibungen";
        public EffectSachanlagen() { Name = "Sachanlagen"; }

        public override IAction CreateStagedAction(ActionCreateParam param) =>
            param.stage == StageID.aborted ? null : new Act(param.CreateCompetence());

        public override void Claim(EffectedPositions ep)
        {
            ep.Add(Sachanlagen, op.write, Rank);
            ep.Add(Investitionen, op.read, ushort.MaxValue);
            ep.Add(Abschreibungen, op.read, ushort.MaxValue);
        }

        private sealed class Act : NormalizerStepAction
        {
            private IPropertyAccessor<double> a_sa, a_inv, a_afa;
            public Act(ICompetence c) : base(c) { }
            public override void Initialize(ActionParameter param)
            {
                a_sa = Acc(param, Sachanlagen);
                a_inv = Acc(param, Investitionen);
                a_afa = Acc(param, Abschreibungen);
            }
            public override void Action(ActionParameter param)
            {
                if (a_sa == null || !a_sa.Writeable) return;
                PropertyProvider prev = GeneralThesaurierung.Previous(param);
                if (prev == null) return;
                param.simperiod[a_sa] = System.Math.Max(0.0, (param.Period > 0 ? prev[a_sa] : prev[a_sa.Name]) + Get(param, a_inv) - Get(param, a_afa));
            }
        }
    }

    /// <summary>
    /// The document's AC parameters (SimResult.AC: abort condition, capital interval) for the
    /// frame: kept in the simulation context under "AC" (an empty ACParam when the document has none).
    /// </summary>
    public class ACComponent : SimComponent
    {
        public ACParam Param { get; private set; }
        public override void CreateComponent(SimSetup setup)
        {
            IDocument doc = setup.Context.Get<IDocument>(Ctx.Document);
            Param = doc != null && doc.Member.ContainsKey(SimResult.AC.ID) ? doc.Get(SimResult.AC) : new ACParam();
            setup.Context["AC"] = Param;
        }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini) { }
    }

    /// <summary>
    /// Makes the configured abort condition abort the run: its first non-aborting target becomes a
    /// fully buffered aborting one (added last, after the condition components).
    /// </summary>
    public class AbortComponent : SimComponent
    {
        private ACParam m_ac;
        public override void CreateComponent(SimSetup setup)
        {
            IDocument doc = setup.Context.Get<IDocument>(Ctx.Document);
            m_ac = doc != null && doc.Member.ContainsKey(SimResult.AC.ID) ? doc.Get(SimResult.AC) : null;
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (m_ac == null || m_ac.IsAbortEmpty) return;
            var targets = ini.ConditionInitializer.TargetsFor(m_ac.AbortCondition);
            if (targets == null) return;
            for (int i = 0; i < targets.Count; i++)
            {
                if (targets[i] is ConditionItemFalseAborted && !(targets[i] is ConditionItemFullBuffered))
                {
                    targets[i] = new ConditionItemFullBufferedTrueAborted(new ResultName(m_ac.AbortCondition, ini.Period, ini.Alternative), setup.Loops);
                    return;
                }
            }
        }
    }
}

namespace norlebex.Divers
{
    /// <summary>
    /// The frames' standard conditions (illiquidity, over-indebtedness) for the document the
    /// alternative belongs to (042 overrides GetDocument per alternative).
    /// </summary>
    public class RFConditionComponent : norlebex.Risiken.SimpleConditionComponent
    {
    }
}

namespace norlebex.IZ
{
    /// <summary>Forecast check: requests the result of the template position "IZ" when the template has it.</summary>
    public class IZComponent : Evdavik.Sim.SimComponent
    {
        public const string Position = "IZ";
        private bool m_has;
        public override void CreateComponent(Evdavik.Sim.SimSetup setup) =>
            m_has = setup.PrepareTemplate?.SimTemplate?.HasTemplate(Position) ?? false;
        public override void CreateEffects(Evdavik.Sim.SimSetup setup, Evdavik.Sim.AlternativePeriod ini)
        {
            if (m_has) ini.ResultInitializer.AddResult(new Evdavik.Sim.ResultRequest(Position, ini));
        }
    }
}
