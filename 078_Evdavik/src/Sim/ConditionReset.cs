/*
 * Gives the regular stage one condition-reset action per thread and alternative.
 */
using Evdavik.Properties;

namespace Evdavik.Sim
{
  public class ConditionResetAction : IAction
  {
    private readonly ICompetence m_competence;

    public ConditionResetAction( int thread, int alternative)
    {
      // The competence is fixed to period 0 for the given alternative and thread.
      m_competence = new Competence(0, alternative, thread);
    }
    public ICompetence Competence { get { return m_competence; } }

    void IAction.Action(ActionParameter param)
    {
    }

    void IAction.Initialize(ActionParameter param)
    {
    }
  }

  public class ConditionReset : IActionProvider
  {
    public ConditionReset()
    {
    }

    IAction IActionProvider.CreateStagedAction(ActionCreateParam param)
    {
      // Any stage other than regular gets null, so no action exists there.
      if (param.stage != StageID.regular)
      {
        return null;
      }
      return new ConditionResetAction(param.thread, param.alternative);
    }
  }
}
