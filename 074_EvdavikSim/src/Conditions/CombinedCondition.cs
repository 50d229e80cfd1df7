/*
 * Base classes for conditions that combine two other named conditions: subclasses supply Check and
 * Dump and read the two resolved values through m_c1 and m_c2. Initialize must run before Check,
 * because both fields stay null until then. CombinedCondition builds time-period buffers from
 * plain string names, while DropVectorCombinedCondition looks up IResultName entries in the drop
 * vector of the action parameter.
 */
using Evdavik.DropZone;
using Evdavik.Properties;
using System;
using System.CodeDom.Compiler;

namespace Evdavik.Sim.Conditions
{
  public abstract class CombinedCondition : Condition
  {
    protected CombinedCondition(string name, string condition1, string condition2)
    {
      m_name = name;
      m_name1 = condition1;
      m_name2 = condition2;
    }

    public override void Initialize(ActionParameter ini)
    {
      // ini must actually be an Evdavik.Destiny.RandomParameter, whose Thread goes to both
      // buffers; any other ActionParameter makes the cast throw InvalidCastException.
      m_c1 = new ConditionValueBufferS(ini.simperiod, m_name1, ((Evdavik.Destiny.RandomParameter)ini).Thread);
      m_c2 = new ConditionValueBufferS(ini.simperiod, m_name2, ((Evdavik.Destiny.RandomParameter)ini).Thread);

      if (m_c1 == null)
      {
        throw new InvalidOperationException("Condition " + m_name1 + " not found");
      }
      if (m_c2 == null)
      {
        throw new InvalidOperationException("Condition " + m_name2 + " not found");
      }
    }

    /// <summary>
    /// Combined conditions claim no effected positions.
    /// </summary>
    public override void Claim(EffectedPositions ep)
    {
    }

    protected readonly string m_name1;

    protected readonly string m_name2;

    protected IConditionValue m_c1;

    protected IConditionValue m_c2;
  }

  public abstract class DropVectorCombinedCondition : Condition
  {
    protected DropVectorCombinedCondition(string name, IResultName condition1, IResultName condition2)
    {
      m_name = name;
      m_name1 = condition1;
      m_name2 = condition2;
    }

    public override void Initialize(ActionParameter ini)
    {
      // Initialization may run only once per instance; a second call throws before any lookup is
      // repeated.
      if (m_c1 != null)
      {
        throw new InvalidOperationException(String.Format("Condition {0} already initialized", m_name1));
      }
      if (m_c2 != null)
      {
        throw new InvalidOperationException(String.Format("Condition {0} already initialized", m_name2));
      }

      // A null result from the lookup means the name is absent, and the checks below report it.
      m_c1 = ini.DropVector.Condition(m_name1);
      m_c2 = ini.DropVector.Condition(m_name2);

      if (m_c1 == null)
      {
        throw new InvalidOperationException(String.Format("Condition {0} not found", m_name1));
      }
      if (m_c2 == null)
      {
        throw new InvalidOperationException(String.Format("Condition {0} not found", m_name2));
      }
    }

    public override void Claim(EffectedPositions ep)
    {
    }

    protected readonly IResultName m_name1;

    protected readonly IResultName m_name2;

    protected IConditionValue m_c1;

    protected IConditionValue m_c2;
  }
}
