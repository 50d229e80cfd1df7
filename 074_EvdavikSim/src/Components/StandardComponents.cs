namespace Evdavik.Sim
{
    /// <summary>Adds one and the same effect to every alternative and period (the frames' "SelfMultiply", "Sachanlagen", ...).</summary>
    public class OneForAllComponent : SimComponent
    {
        protected readonly Effect m_effect;
        public OneForAllComponent(Effect effect) { m_effect = effect; }
        public override void CreateComponent(SimSetup setup) { }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini) => ini.AddEffect(m_effect);
    }

    /// <summary>Multiplies the positions by the factors collected in the multiplier list (param.ApplyMultiplier).</summary>
    public class EffectSelfMultiply : Effect
    {
        public EffectSelfMultiply() { Name = "SelfMultiply"; }

        public override IAction CreateStagedAction(ActionCreateParam param) => param.stage != StageID.aborted ? new MultiplyAction(param.CreateCompetence()) : null;

        private sealed class MultiplyAction : IAction
        {
            private readonly Competence m_competence;
            public MultiplyAction(Competence competence) { m_competence = competence; }
            ICompetence IAction.Competence => m_competence;
            void IAction.Action(ActionParameter param) => param.ApplyMultiplier();
            void IAction.Initialize(ActionParameter param) { }
        }
    }

    /// <summary>Collects the results of every alternative and period (AllResultsUncompiled).</summary>
    public class AllResultsComponent : SimComponent
    {
        public override void CreateComponent(SimSetup setup) { }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini) => ini.AddResult(new AllResultsUncompiled(ini.Competence));
    }
}

namespace Evdavik.Aggr
{
    /// <summary>The normalizer step that leaves the plan as it is (frames run without normalization).</summary>
    public class NoNormalizer : Evdavik.Sim.Effect
    {
        public NoNormalizer() { Name = "NoNormalizer"; }
        public override Evdavik.Sim.IAction CreateStagedAction(Evdavik.Sim.ActionCreateParam param) => null;
    }
}
