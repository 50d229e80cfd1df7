/*
 * Abstract yes/no test on the current simulation state. GetValue forwards to Check, so a Condition
 * can also serve as a bool value source. BoolCondition reads through the accessor that
 * MemberCondition.Initialize fetches, so Initialize must run before Check.
 */
using System.CodeDom.Compiler;
using Evdavik.Properties;

namespace Evdavik.Sim
{
  public abstract class Condition : Destiny.IDumpable, IValueSource<bool> 
  {
    protected string m_name;

    /// <summary>
    /// Besagt, ob die Bedingung zutrifft oder nicht.
    /// </summary>
    /// <param name="param">Informationsstand bezüglich des Turnus'</param>
    /// <returns>true: Bedingung trifft zu  </returns>
    public abstract bool Check(ActionParameter param);

    public string Name { get { return m_name; } }

    public virtual IValueSource<bool> Clone()
    {
      // MemberwiseClone makes a shallow copy, so the clone shares the name and the accessor
      // reference.
      return (IValueSource<bool>)MemberwiseClone();
    }

    public virtual void Initialize(ActionParameter ini)
    {
    }

    public abstract void Claim(EffectedPositions ep);

    bool IValueSource<bool>.GetValue(ActionParameter param)
    {
      return Check(param);
    }

    public virtual void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine(Name);
    }
  }

  public class BoolCondition : MemberCondition<bool>
  {
    public BoolCondition(string membername)
      : base(membername)
    {
    }

    public override bool Check(ActionParameter param)
    {
      // Reads the member from the period chosen by SetAlternative. m_acc stays null until
      // Initialize has run.
      return m_acc[param.simperiod];
    }
  }
}
