using System.CodeDom.Compiler;
using Evdavik.Properties;

namespace Evdavik.Sim
{
  /// <summary>
  /// Generische Schablone für verschiedene Conditions mit verschiedenen Eigenschaften
  /// </summary>
  /// <typeparam name="T">Typ des Members </typeparam>
  public abstract class MemberCondition<T> : Condition
  {
    protected string m_member;
    protected IPropertyAccessor<T> m_acc;

    // member with "_Condition_" prefixed in it.
    protected MemberCondition(string membername)
    {
      this.m_name = membername;
      // The property name gets the prefix "_Condition_"; Name keeps the plain name.
      this.m_member = "_Condition_" + membername;
    }
    /// <summary>Holt den Accessor auf den Member aus dem Bezugsrahmen.</summary>
    /// <param name="ini">Initializer</param>
    public override void Initialize(ActionParameter ini)
    {
      this.m_acc = ini.SimTemplate.SafeAccessorOf<T>(m_member);
    }
    /// <summary>
    /// Claim
    /// </summary>
    /// <param name="ep"></param>
    public override void Claim(EffectedPositions ep)
    {
      // Claims read access with the highest rank, ushort.MaxValue.
      ep.Add(this.m_member, op.R, ushort.MaxValue);
    }
  }
}
