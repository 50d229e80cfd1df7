/*
 * Builds adders for registered positions and chooses each position kind through
 * AdderList.CreateAdder, as the per-thread AdderList does. It also lists every property name the
 * adders touch and dumps their definitions.
 */
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Compiler;

namespace Evdavik.Sim
{
  public class PrepareAdderList : PreparationList<Adder>
  {
    ///Rahmenobjekt für den Simulationslauf.
    private readonly IReadonlyTemplate m_template;

    public PrepareAdderList(IReadonlyTemplate template)
    {
      m_template = template;
    }

    protected override Adder RegisterNew(IPosition position)
    {
      // The template attributes decide the kind: additive or subtractive, whether negatives are
      // allowed, or a paired position.
      return new Adder(AdderList.CreateAdder(position, m_template));
    }
    public IEnumerable<string> EffectedItems
    {
      get
      {
        // Distinct reports a shared paired partner only once.
        return (from x in m_items
                from y in x.EffectedItems()
                select y).Distinct();
      }
    }
    public void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("Adder-Definition [ Nr: Name=Inhalt]");
      ++writer.Indent;
      for (int i = 0; i < m_items.Count; ++i)
      {
        // Prints a line such as "0: name:AdditivePositionAllowNegative name", built from the
        // index, the name and the position's ToString.
        writer.WriteLine("{0}: {1}:{2}", i, m_names[i], m_items[i].ToString());
      }
      --writer.Indent;
    }
  }
}
