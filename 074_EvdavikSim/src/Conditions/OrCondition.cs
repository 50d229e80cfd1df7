/*
 * Logical OR over two conditions, with one variant for each combined base class; each variant
 * checks the resolved values and dumps a readable formula.
 */
using Evdavik.Properties;
using Evdavik.DropZone;
using System.CodeDom.Compiler;

namespace Evdavik.Sim.Conditions
{
  public class OrCondition : CombinedCondition
  {
    public OrCondition(string name, string condition1, string condition2)
      : base(name, condition1, condition2)
    {
    }

    public override bool Check(ActionParameter param)
    {
      // This short-circuits, so m_c2 is not read when m_c1 complies; before Initialize the null
      // m_c1 throws NullReferenceException.
      return m_c1.Complied || m_c2.Complied;
    }

    public override void Dump(IndentedTextWriter writer)
    {
      // For a condition named x that combines a and b, this writes x=a or b.
      writer.WriteLine("{0}={1} or {2}", m_name, m_name1, m_name2);
    }
  }

  public class DropVectorOrCondition : DropVectorCombinedCondition
  {
    public DropVectorOrCondition(string name, IResultName condition1, IResultName condition2)
      : base(name, condition1, condition2)
    {
    }

    public override bool Check(ActionParameter param)
    {
      return m_c1.Complied || m_c2.Complied;
    }

    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("{0}={1} or {2}", m_name, m_name1, m_name2);
    }
  }

}
