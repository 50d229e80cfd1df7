using System.CodeDom.Compiler;
using System.Collections.Generic;
using Evdavik.Properties;

namespace Evdavik.Sim
{
  /// <summary>
  /// Wenn man Wurfergebnisse auf ein Boden, Gebäude- oder Verpflichtungselement apply dann T .
  /// So verändert man die Eigenschaften eines Elements.
  /// Zitat aus der Spezifikation "Es wird nicht jedes Wurfergebnis sofort auf die Bilanzen angewendet 
  /// sondern zunächst durch eine Liste und später ein Wert Position geführt um ein „Anwenden“ eines Wertes 
  /// zu unterbinden und überhaupt eine zentrale Stelle für die Betrachtung zu haben."
  /// </summary>
  public abstract class AddablePosition : IAdd
	{
    /// <summary>
    /// A position that has its own IAdd does the booking itself; otherwise this class reads, adds
    /// and writes back.
    /// </summary>
    protected readonly IPropertyAccessor<double> m_position;
    protected readonly IAdd m_add;
    /// <summary>Base Constructor</summary>
    /// <param name="acc">Accessor</param>
    protected AddablePosition(IPropertyAccessor<double> acc)
    {
      m_position = acc;
      // Falls back to this, so m_add is never null.
      m_add = (m_position as IAdd) ?? this;
    }

    #region member functions IAdd
    /// <summary>Addiert den Wert <paramref name="sum"/> zu Eigenschaft <paramref name="p"/>.</summary>
    /// <param name="p">Liste von Eigenschaften</param>
    /// <param name="sum">InnenSumme</param>
    void IAdd.Add(PropertyProvider p, double sum)
    {
      // Plain read-add-write with no limit; the floor rules live in the subclasses.
      p[m_position] = p[m_position] + sum;
    }

    public string Name
    {
      get
      {
        return m_position.Name;
      }
    }
    #endregion

    #region abstract
    /// <summary>Bucht den Wert <paramref name="value"/> auf die Position in <paramref name="p"/>.</summary>
    /// <param name="p">Liste von Eigenschaften.</param> 
    /// <param name="value">Aufzuaddierender Wert</param>
		public abstract void Add(PropertyProvider p, double value);

    public abstract void Dump(IndentedTextWriter writer);
    #endregion
    
    #region Listen

    public virtual HashSet<string> EffectedItems()
    {
      return new HashSet<string>() { m_position.Name };
    }
    #endregion

    public override string ToString()
    {
      return GetType().Name + " " + m_position.Name;
    }
  }

  public class AdditivePositionAllowNegative : AddablePosition
  {
    public AdditivePositionAllowNegative(IPropertyAccessor<double> acc)
      : base(acc)
    {
    }
    public override void Add(PropertyProvider p, double value)
    {
      m_add.Add(p, value);
    }
    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("Addiert auf Position " + m_position.Name +
                       ", Negative Ergebnisse sind erlaubt");
    }
  }

  public class SubtraktivePositionAllowNegative : AddablePosition
  {
    public SubtraktivePositionAllowNegative(IPropertyAccessor<double> acc)
      : base(acc)
    {
    }
    public override void Add(PropertyProvider p, double value)
    {
      m_add.Add(p, -value);
    }
    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("Subtrahiert von Position " + m_position.Name +
                       ", Negative Ergebnisse sind erlaubt");
    }
  }

  public class AdditivePositionForbidNegative : AddablePosition
  {
    public AdditivePositionForbidNegative(IPropertyAccessor<double> acc)
      : base(acc)
    {
    }
    public override void Add(PropertyProvider p, double value)
    {
      double oldvalue = m_position[p];
      // Clamped at zero: old 5, value -8 gives 0; old 5, value -3 gives 2. If the result would be
      // exactly 0, it also takes the else path.
      if (value > -oldvalue)
      {
        m_position[p] = oldvalue + value;
      }
      else
      {
        m_position[p] = 0d;
      }
    }
    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("Addiert auf Position " + m_position.Name
                     + ", Wert bleibt >= 0");
    }
  }
  public class SubtraktivePositionForbidNegative : AddablePosition
  {
    public SubtraktivePositionForbidNegative(IPropertyAccessor<double> acc)
      : base(acc)
    {
    }
    public override void Add(PropertyProvider p, double value)
    {
      double oldvalue = m_position[p];
      // Risk is subtracted with a floor: old 5, value 8 gives 0; old 5, value 3 gives 2.
      if (value < oldvalue)
      {
        m_position[p] = oldvalue - value;
      }
      else
      {
        m_position[p] = 0d;
      }
    }
    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("Subtrahiert Position " + m_position.Name
                     + ", Wert bleibt >= 0");
    }
  }
  /// <summary>
  /// Addierposition mit einer zweiten, gepaarten Position, auf die Werte mit
  /// umgekehrtem Vorzeichen gebucht werden.
  /// </summary>
  public abstract class AddablePositionPaired : AddablePosition
  {
    protected readonly IPropertyAccessor<double> m_paired;
    protected readonly IAdd m_sub;
    /// <summary>Base Constructor</summary>
    /// <param name="acc">Accessor der Position.</param>
    /// <param name="pair">Accessor der gepaarten Position.</param>
    protected AddablePositionPaired(IPropertyAccessor<double> acc,
      IPropertyAccessor<double> pair)
      : base(acc)
    {
      m_paired = pair;
      // If the pair is not an IAdd, a plain read-add-write on the pair is used, so m_sub is never null.
      m_sub = (pair as IAdd) ?? new AdditivePositionAllowNegative(pair);
    }
    public override HashSet<string> EffectedItems()
    {
      return new HashSet<string>() { m_position.Name, m_paired.Name };
    }
    public override string ToString()
    {
      return GetType().Name + " " + m_position.Name + "/" + m_paired.Name;
    }
  }

  public class AdditivePositionPaired : AddablePositionPaired
  {
    public AdditivePositionPaired(IPropertyAccessor<double> acc,
      IPropertyAccessor<double> pair)
      : base(acc, pair)
    {
    }
    public override void Add(PropertyProvider p, double value)
    {
      // Positive values go onto this position; a negative value goes as a positive amount onto the
      // pair. -3 gives +3 on the pair.
      if (value >= 0)
      {
        m_add.Add(p, value);
      }
      else
      {
        m_sub.Add(p, -value);
      }
    }
    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("Addiert Werte>0 auf Position " + m_position.Name
                    + " und subtrahiert Werte<0 von Position " + m_paired.Name);
    }
  }

  public class SubtraktivePositionPaired : AddablePositionPaired
  {
    public SubtraktivePositionPaired(IPropertyAccessor<double> acc,
      IPropertyAccessor<double> pair)
      : base(acc, pair)
    {
    }
    public override void Add(PropertyProvider p, double value)
    {
      // Positive risk is taken off this position; negative risk goes to the pair with its sign as
      // it stands.
      if (value >= 0)
      {
        m_add.Add(p, -value);
      }
      else
      {
        m_sub.Add(p, value);
      }
    }
    public override void Dump(IndentedTextWriter writer)
    {
      // The placeholders are swapped against the argument order: {1} is the pair and {0} is the
      // position.
      writer.WriteLine("Subtrahier Werte>0 von Position {1} und addiert Werte<0 aufPosition {0}", m_position.Name, m_paired.Name);
    }
  }
}
