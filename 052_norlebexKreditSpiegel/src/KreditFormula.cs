/*
 * Computes a credit line limit from balance-sheet positions, either as a number or as formula
 * text. Each item with a member name contributes factor × position value, and Absolute1 is always
 * added as one more term. Operation then chooses the maximum, the minimum or the sum of these
 * terms. BezugVorjahr redirects reads to the previous year. Ensure3 pads Items to three non-null
 * entries, which the loops rely on because they dereference every element.
 */
namespace norlebex.KreditSpiegel
{
  using System;
  using System.Collections.Generic;
  using System.Globalization;
  using System.Linq;
  using System.Text;
  using teldarel.data;
  using Evdavik.Properties;

  public class KreditFormula : IKreditrahmenFormula
  {
    public double Absolute1 { get; set; }

    public KreditrahmenItem[] Items { get; set; }

    public OperationType Operation { get; set; }

    public bool BezugVorjahr { get; set; }

    /// <summary>
    /// Keeps longer arrays as they are; only missing or null slots are filled.
    /// </summary>
    public void Ensure3()
    {
      if (this.Items == null)
      {
        this.Items = new KreditrahmenItem[3];
      }
      else if (this.Items.Length < 3)
      {
        List<KreditrahmenItem> items = this.Items.ToList();
        while (items.Count < 3)
        {
          items.Add(new KreditrahmenItem());
        }

        this.Items = items.ToArray();
      }

      for (int i = 0; i < this.Items.Length; i++)
      {
        if (this.Items[i] == null)
        {
          this.Items[i] = new KreditrahmenItem();
        }
      }
    }

    /// <summary>
    /// Example: one item with faktor 0.5 on a position worth 100 and Absolute1 = 20 gives 50 with
    /// Max, 20 with Min and 70 with Sum. An unknown operation gives NaN.
    /// </summary>
    public double Formula(PropertyProvider jap)
    {
      if (this.Items == null)
      {
        return 0;
      }

      if (this.BezugVorjahr)
      {
        // This cast throws unless the provider is a Jahresabschluss.
        jap = ((Jahresabschluss)jap).Vorjahr;
      }

      List<double> l = new List<double>();
      foreach (KreditrahmenItem rahmenitem in this.Items)
      {
        if (!string.IsNullOrEmpty(rahmenitem.member))
        {
          l.Add(rahmenitem.faktor * jap[rahmenitem.member]);
        }
      }

      // Because Absolute1 is always appended, the list has at least one term, and with no named
      // items the result is just Absolute1.
      l.Add(this.Absolute1);

      if (l.Count == 0)
      {
        return 0;
      }

      if (l.Count == 1)
      {
        return l[0];
      }

      if (this.Operation == OperationType.Max)
      {
        return l.Max();
      }

      if (this.Operation == OperationType.Min)
      {
        return l.Min();
      }

      if (this.Operation == OperationType.Sum)
      {
        return l.Sum();
      }

      return double.NaN;
    }

    /// <summary>
    /// Builds the same calculation as text, using invariant number formatting so that decimals
    /// always use a point.
    /// </summary>
    public string JAFormula(string index)
    {
      if (this.Items == null)
      {
        return "0.0";
      }

      List<string> l = new List<string>();
      foreach (KreditrahmenItem rahmenitem in this.Items)
      {
        if (!string.IsNullOrEmpty(rahmenitem.member))
        {
          // The order of the arguments places "[-1]" before the index, for example faktor 0.5,
          // member "EK" and index "x" with BezugVorjahr give "0.5*EKx" preceded by... namely
          // "0.5*EK[-1]x".
          l.Add(string.Format("{0}*{1}{3}{2}",
            rahmenitem.faktor.ToString(NumberFormatInfo.InvariantInfo),
            rahmenitem.member,
            index,
            BezugVorjahr ? "[-1]" : string.Empty));
        }
      }

      l.Add(this.Absolute1.ToString(NumberFormatInfo.InvariantInfo));

      if (l.Count == 0)
      {
        return "0.0";
      }

      if (l.Count == 1)
      {
        return l[0].ToString();
      }

      if (this.Operation == OperationType.Max)
      {
        StringBuilder sb = new StringBuilder();
        // Terms a, b and c nest as "Max(a;Max(b;c))", with one closing parenthesis per opener.
        for (int i = 0; i < l.Count - 1; i++)
        {
          sb.AppendFormat("Max({0};", l[i]);
        }

        sb.Append(l.Last());
        for (int i = 0; i < l.Count - 1; i++)
        {
          sb.Append(")");
        }

        return sb.ToString();
      }

      if (this.Operation == OperationType.Min)
      {
        StringBuilder sb = new StringBuilder();
        for (int i = 0; i < l.Count - 1; i++)
        {
          sb.AppendFormat("Min({0};", l[i]);
        }

        sb.Append(l.Last());
        for (int i = 0; i < l.Count - 1; i++)
        {
          sb.Append(")");
        }

        return sb.ToString();
      }

      if (this.Operation == OperationType.Sum)
      {
        return string.Join(" + ", l.ToArray());
      }

      // An unknown operation gives null.
      return null;
    }

    /// <summary>
    /// Lazily returns the names of positions referenced by items, in order; it may be empty but is
    /// never null.
    /// </summary>
    public IEnumerable<string> UsedPositions
    {
      get
      {
        if (this.Items != null)
        {
          foreach (KreditrahmenItem rahmenitem in this.Items)
          {
            if (!string.IsNullOrEmpty(rahmenitem.member))
            {
              yield return rahmenitem.member;
            }
          }
        }
      }
    }
  }
}
