using Evdavik.Properties;

namespace Evdavik.Sim
{
  /// <summary>
  /// Eigenschaft in einem Alternativeframe mit einer Bedingungsfunktion prüfen.
  /// Die Eigenschaft sollte im Period-Scope liegen.
  /// </summary>
  public abstract class ValueCondition : MemberCondition<double>
  {
    /// <summary>Bedingungsfunktion für den Wert der Eigenschaft.</summary>
    public delegate bool ConditionFunction(double testValue);
    private readonly ConditionFunction m_condition;
    /// <summary>Konstruktor</summary>
    /// <param name="membername">Name des Members.</param>
    /// <param name="function">Bedingungsfunktion.</param>
    public ValueCondition(string membername, ConditionFunction function)
      : base(membername)
    {
      m_condition = function;
    }

    public override bool Check(ActionParameter param)
    {
      // Works on the current period, so SetAlternative and Initialize must have run first.
      return m_condition(param.simperiod[m_acc]);
    }
  }
}
