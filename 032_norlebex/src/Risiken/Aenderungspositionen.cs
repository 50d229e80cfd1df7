/*
 * Pairs six of the position IDs from Positionen with an AllowNegative flag, and
 * Aenderungspositionen builds that fixed list in its constructor. The six entries come in the same
 * order as RenderRatingImpact.Lines.
 */
using System.Collections.Generic;
using Evdavik;
using Evdavik.Properties;

namespace norlebex.Risiken
{

    public class Aenderungsposition
  {
    public IDType<Prop> MemberName { get; }
    public bool AllowNegative { get; }

    public Aenderungsposition(IDType<Prop> member, bool allowNegative)
    {
      this.MemberName = member;
      this.AllowNegative = allowNegative;
    }
  }

    public class Aenderungspositionen
  {

    public List<Aenderungsposition> Positionen { get; }

    public Aenderungspositionen()
    {
      // Revenue and material cost are the two entries created with AllowNegative false; the four
      // damage and capital positions get true.
      this.Positionen = new List<Aenderungsposition>
      {
        new Aenderungsposition(Risiken.Positionen.umsatzerloese, false),
        new Aenderungsposition(Risiken.Positionen.materialaufwand, false),
        new Aenderungsposition(Risiken.Positionen.EBITDASchaden, true),
        new Aenderungsposition(Risiken.Positionen.ImpairmentSchaden, true),
        new Aenderungsposition(Risiken.Positionen.EBITSchaden, true),
        new Aenderungsposition(Risiken.Positionen.gezKapital, true)
      };
    }
  }
}
