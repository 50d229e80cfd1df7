namespace Evdavik.Sim
{
    /// <summary>
    /// Books the summands collected in the adders (e.g. the risk catalogue's losses) onto the
    /// period; added after the effects that fill the adders.
    /// </summary>
    public class EffectAdd : Effect
    {
        public EffectAdd() { Name = "Add"; }

        public override IAction CreateStagedAction(ActionCreateParam param) => param.stage != StageID.aborted ? new AddAction(param.CreateCompetence()) : null;

        private sealed class AddAction : IAction
        {
            private readonly Competence m_competence;
            public AddAction(Competence competence) { m_competence = competence; }
            ICompetence IAction.Competence => m_competence;
            void IAction.Action(ActionParameter param) => param.ApplyAdder();
            void IAction.Initialize(ActionParameter param) { }
        }
    }
}
