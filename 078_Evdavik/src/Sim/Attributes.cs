using Evdavik.Algebra.Attributes;
using Evdavik.Properties;
using Evdavik.Compiler;

namespace Evdavik.Sim
{
  /// <summary>hier werden Attribute definiert, die man in den Templates verwenden kann.</summary>
  public static class Attributes
  {
    /// <summary>Eigenschaft ist ein Risiko, die Werte sind grundsätzlich einsetzbar bei der Risikoverteilung.</summary>
    public static readonly AttrID<Prop, bool> RiskNegativeAttribute =
      new AttrID<Prop, bool>("risk");

    /// <summary>wird bei Risiken verwendet um ein Paar Positionen zu definieren.</summary>
    public static readonly AttrID<Prop, string> RiskPairAttribute =
      new AttrID<Prop, string>("risk_pair");

    /// <summary>wird bei Risiken verwendet um zu verhindern, dass sie einfach auf 0 gesetzt werden.</summary>
    public static readonly AttrID<Prop, bool> AllowNegativeAttribute =
      new AttrID<Prop, bool>("allownegative");

    /// <summary>
    /// Attribute key "Risikoposition"; the adder logic below only reads "risk", "risk_pair" and
    /// "allownegative".
    /// </summary>
    public static readonly AttrID<Prop, bool> RisikopositionAttribute =
      new AttrID<Prop, bool>("Risikoposition");
  }
}
