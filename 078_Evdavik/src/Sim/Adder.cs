using System.CodeDom.Compiler;
using Evdavik.Properties;
using Evdavik.Compiler;

namespace Evdavik.Sim
{
  /// <summary>
  /// Holds the value a position will get in this run; the summand is set from outside and booked by
  /// Apply.
  /// </summary>
  public sealed class Adder
  {
    /// <summary>der Wert, den man für diese Position verwenden kann.</summary>
    public double summand;

    public readonly Competence competence;

    /// <summary>Position wie sie zurückgegeben wird.</summary>
    private readonly AddablePosition m_position;

    /// <summary>Konstruktor</summary>
    /// <param name="position">Addierposition</param>
    public Adder(AddablePosition position)
    {
      m_position = position;
      competence = new Competence();
    }

    #region Eigenschaften der Position
    /// <summary>Name.</summary>
    public string Name
    {
      get
      {
        return m_position.Name;
      }
    }
    /// <summary>Der Summand wird auf der Position abgelegt.</summary>
    /// <param name="p">Provider auf dem der Wert abgelegt werden soll.</param>
    public void Apply(PropertyProvider p)
    {
      // A summand of zero is skipped, so floored positions are not touched when there is nothing
      // to book.
      if (summand != 0)
      {
        m_position.Add(p, summand);
      }
    }
    #endregion

    #region Listen
    /// <summary>Listet alle von dieser Addierposition abhängigen Werte auf.</summary>
    /// <returns>Liste der von dieser Position abhängigen Peoperties.</returns>
    public System.Collections.Generic.HashSet<string> EffectedItems()
    {
      return m_position.EffectedItems();
    }
    #endregion
    public override string ToString()
    {
      return m_position.ToString();
    }
    public void Dump(IndentedTextWriter writer)
    {
      m_position.Dump(writer);
    }
  }
}
