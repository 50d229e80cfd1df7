// Simulation pieces the property frame uses.
using System.Collections.Generic;
using System.Linq;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.Immo.Simulation
{
  /// <summary>
  /// Evaluates the period's conditions early (rank 701, after the normalizer) and stores each value in its
  /// "_Condition_&lt;name&gt;" position, so actions of the same period (bankruptcy 720, emergency sales 780) can read
  /// whether a condition holds through ConditionValueBufferS.
  /// </summary>
  public class ConditionEffect : Effect
  {
    private readonly int m_alternative, m_period;
    private IValueSource<bool>[] m_sources = new IValueSource<bool>[0];

    public ConditionEffect(int alternative, int period)
    {
      m_alternative = alternative;
      m_period = period;
      Name = "Conditions";
    }

    public override void Initialize(Initializer ini)
    {
      base.Initialize(ini);
      // conditions without a source are read from their own position (BoolCondition) and need no evaluation here
      if (ini.action == IniAction.Final || ini.action == IniAction.Claim)
        m_sources = ini.conditions.Requests.Where(x => x.Source != null).Select(x => x.Source).ToArray();
    }

    public override void Claim(EffectedPositions ep)
    {
      base.Claim(ep);
      foreach (var s in m_sources)
      {
        s.Claim(ep);
        ep.Add("_Condition_" + s.Name, op.Write);
      }
    }

    public override IAction CreateStagedAction(ActionCreateParam param) =>
      param.stage == StageID.regular && m_sources.Length > 0 ? new Evaluate(m_sources.Select(x => x.Clone()).ToArray(), param.CreateCompetence()) : null;

    class Evaluate : IAction
    {
      readonly IValueSource<bool>[] m_sources;
      IPropertyAccessor<bool>[] m_targets;
      public ICompetence Competence { get; }
      public Evaluate(IValueSource<bool>[] sources, ICompetence competence) { m_sources = sources; Competence = competence; }

      public void Initialize(ActionParameter param)
      {
        m_targets = new IPropertyAccessor<bool>[m_sources.Length];
        for (int i = 0; i < m_sources.Length; i++)
        {
          m_sources[i].Initialize(param);
          m_targets[i] = param.SimTemplate.SafeWriteableAccessorOf<bool>("_Condition_" + m_sources[i].Name);
        }
      }

      public void Action(ActionParameter param)
      {
        for (int i = 0; i < m_sources.Length; i++)
          m_targets[i][param.simperiod] = m_sources[i].GetValue(param);
      }
    }
  }
}

namespace Evdavik.Aggr
{
  /// <summary>
  /// Splits a result of the simulated alternative 0 by a condition into two result alternatives: 1 ("Betrieb") takes
  /// the value of the runs in which the condition does not hold, 2 ("Insolvenz") of those in which it holds; the
  /// other alternative counts the run as aborted, so its conditional figures are the means given the condition.
  /// Without a condition (no abort condition set) every run goes to alternative 1.
  /// </summary>
  public class TwoInOneResult : Effect
  {
    private readonly string m_result, m_condition;
    private IResultName m_without, m_with;
    private IValueSource<double> m_source;

    public TwoInOneResult(string result, string condition)
    {
      m_result = result;
      m_condition = condition;
      Name = "TwoInOne " + result;
      Rank = 790;
    }

    public override void Initialize(Initializer ini)
    {
      base.Initialize(ini);
      if (ini.action != IniAction.Final) return;
      var rq = ini.results.Requests.FirstOrDefault(x => x.Name == m_result);
      m_source = rq?.Source ?? new PropertyValueSource(m_result);
      var field = rq?.Field ?? new ResultField();
      var f1 = field.Clone(); f1.ResultName = new ResultName(m_result, ini.period, 1);
      var f2 = field.Clone(); f2.ResultName = new ResultName(m_result, ini.period, 2);
      var t1 = new ResultTechnique(m_result, f1, new Competence(ini.period, 1));
      var t2 = new ResultTechnique(m_result, f2, new Competence(ini.period, 2));
      ini.DropZone.AddObservation(t1);
      ini.DropZone.AddObservation(t2);
      m_without = t1.ResultName;
      m_with = t2.ResultName;
    }

    public override void Claim(EffectedPositions ep)
    {
      base.Claim(ep);
      ep.Add(m_result, op.Read);
      if (m_condition != null) ep.Add("_Condition_" + m_condition, op.Read);
    }

    public override IAction CreateStagedAction(ActionCreateParam param) =>
      m_without == null ? null : new Split(this, param.stage != StageID.aborted, param.CreateCompetence());

    class Split : IAction
    {
      readonly TwoInOneResult m_r;
      readonly bool m_regular;
      readonly IValueSource<double> m_source;
      IConditionValue m_condition;
      DropVector.Pusher<double> m_without, m_with;
      public ICompetence Competence { get; }
      public Split(TwoInOneResult r, bool regular, ICompetence competence)
      {
        m_r = r; m_regular = regular; Competence = competence;
        m_source = r.m_source.Clone();
      }

      public void Initialize(ActionParameter param)
      {
        m_without = param.DropVector[m_r.m_without];
        m_with = param.DropVector[m_r.m_with];
        if (!m_regular) return;
        m_source.Initialize(param);
        if (m_r.m_condition != null) m_condition = new ConditionValueBufferS(param.simperiod, m_r.m_condition, param.Thread);
      }

      public void Action(ActionParameter param)
      {
        if (!m_regular)
        {
          m_without?.SetAborted();
          m_with?.SetAborted();
          return;
        }
        double v = m_source.GetValue(param);
        bool holds = m_condition?.Complied ?? false;
        if (holds) { m_without?.SetAborted(); m_with?.SetRegular(v); }
        else { m_with?.SetAborted(); m_without?.SetRegular(v); }
      }
    }
  }
}
