using System;
using System.CodeDom.Compiler;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Compiler;
using Evdavik.Algebra.Attributes;

namespace Evdavik.Sim
{
  /// <summary>Verwaltung der negativen/positiven Summanden.</summary>
	public sealed class AdderList
	{
    /// <summary>für jeden Summand jeweils die entsprechende Eigenschaft.</summary>
    private readonly Adder[] adder;

    /// <summary>Liste der Eigenschaften auf die die Summanden referenzieren.</summary>
    private readonly IPosition[] names;

    /// <summary>
    /// Carries only the thread number.
    /// </summary>
    public readonly Competence competence;

    #region Konstruktor
    /// <summary>Konstruktor</summary>
    /// <param name="al">Vorbereitete Summandenliste</param>
    /// <param name="templ">Bezugsrahmen</param>
    /// <param name="thread">Thread</param>
    public AdderList(PrepareAdderList al, IReadonlyTemplate templ, int thread)
		{
      // Names and adders share one index, so the indexers work on both arrays together.
      competence = new Competence(){ thread = thread };
      names = al.Names.ToArray();
      adder = new Adder[names.Length];
      for (int i = 0; i < names.Length; ++i)
      {
        adder[i] = new Adder(CreateAdder(names[i], templ));
      }
		}
    #endregion

    /// <summary>Anzahl an Elementen</summary>
    public int Length
    {
      get
      {
        return names.Length;
      }
    }
  
    /// <summary>Summanden auf 0 zurücksetzen</summary>
    public void Reset()
    {
      // Counts down to zero; the summand of every adder goes back to 0 and the positions stay as
      // they are.
      for (int i = adder.Length; i > 0; )
      {
        adder[--i].summand = 0;
      }
    }

    /// <summary>Erzeugt abhängig von den Attributen der Position die passende Addierposition.</summary>
    /// <param name="name">Position</param>
    /// <param name="templ">Bezugsrahmen</param>
    /// <returns>Addierposition</returns>
    internal static AddablePosition CreateAdder(IPosition name, IReadonlyTemplate templ)
    {
      IPropertyAccessor<double> acc = templ.SafeAccessorOf<double>(name);
      IReadonlyAttributed<Prop> attributes = templ.GetAttributes(name);
      bool risk = attributes.RiskNegative();
      bool allowNegative = attributes.AllowNegative();
      string pairName = attributes.RiskPair();
      // An empty or missing "risk_pair" counts as no pair; the ?. gives null for a null string,
      // and null > 0 is false.
      IPropertyAccessor<double> pair = pairName?.Length > 0 ? templ.SafeAccessorOf<double>(pairName) : null;
      if (risk)
      {
        if (allowNegative)
        {
          return new SubtraktivePositionAllowNegative(acc);
        }
        if (pair != null)
        {
          return new SubtraktivePositionPaired(acc, pair);
        }
        return new SubtraktivePositionForbidNegative(acc);
      }
      if (allowNegative)
      {
        return new AdditivePositionAllowNegative(acc);
      }
      if (pair != null)
      {
        return new AdditivePositionPaired(acc, pair);
      }
      return new AdditivePositionForbidNegative(acc);
    }
    
    /// <summary>Summanden auf den Position aufaddieren</summary>
    public void Apply(PropertyProvider p)
    {
      // Applies the adders in list order; with paired or floored positions the result can depend
      // on that order.
      for (int i = 0; i < adder.Length; ++i)
      {
        adder[i].Apply(p);
      }
    }

    #region indexer
    /// <summary>Zugriff auf einen Summanden</summary>
    /// <param name="index">Index mit typsicherheit</param>
    public Adder this[Int<Adder> index]
    {
      get
      {
        return adder[index.Index];
      }
    }

    /// <summary>Zugriff auf einen Summanden</summary>
    /// <param name="key">Name des Index</param>
    public Adder this[string key]
    {
      get
      {
        // Linear search by name; if a name appears twice, the first one wins.
        int index = Array.IndexOf(names, key);
        if (index < 0)
        {
          // An unknown name throws instead of giving null.
          throw new IndexOutOfRangeException("adder key not found");
        }
        return adder[index];
      }
    }
    #endregion
  }

  /// <summary>Addiert Summanden hinzu.</summary>
  internal static class AdderAttributes
  {
    /// <summary>Negative Ergebnisse sind erlaubt.</summary>
    /// <param name="pvt">Zugriff auf die Attribute</param>
    /// <returns>Negative Ergebnisse sind erlaubt.</returns>
    public static bool AllowNegative(this IReadonlyAttributed<Prop> pvt)
    {
      // Missing attributes come back as the default value, as GetAttribute returns it.
      return pvt.GetAttribute<bool>(AllowNegativeAttribute);
    }

    /// <summary>Handelt es sich um ein Risiko.</summary>
    /// <param name="pvt">Zugriff auf die Attribute</param>
    /// <returns>Handelt es sich um ein Risiko.</returns>
    public static bool RiskNegative(this IReadonlyAttributed<Prop> pvt)
    {
      return pvt.GetAttribute<bool>(RiskNegativeAttribute);
    }

    /// <summary>Gibt es zu diesem Risiko einen Paarungspartner.</summary>
    /// <param name="pvt">Zugzriff auf die Attribute</param>
    /// <returns>Gibt es zu diesem Risiko einen Paarungspartner.</returns>
    public static string RiskPair(this IReadonlyAttributed<Prop> pvt)
    {
      return pvt.GetAttribute<string>(RiskPairAttribute);
    }

    /// <summary>Risiko</summary>
    private static readonly AttrID<Prop, bool> RiskNegativeAttribute =
     new AttrID<Prop, bool>("risk");


    /// <summary>Negative Ergebnisse sind erlaubt</summary>
    public static readonly AttrID<Prop, bool> AllowNegativeAttribute =
      new AttrID<Prop, bool>("allownegative");

    /// <summary>Risikoposition mit Paarungspartner</summary>
    public static readonly AttrID<Prop, string> RiskPairAttribute =
      new AttrID<Prop, string>("risk_pair");
  }
}
