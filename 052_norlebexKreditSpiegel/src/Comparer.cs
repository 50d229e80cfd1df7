/*
 * Orders overdraft lines with fixed-rate lines first, by ascending fixed rate, then variable-rate
 * lines, which compare as equal to each other.
 */
using System.Collections.Generic;

namespace norlebex.KreditSpiegel
{
  /* gemäß excel */
  public class Comparer : IComparer<Dispo>
  {
    public int Compare(Dispo a, Dispo b)
    {
      if (a.IsFixZins)
      {
        if (b.IsFixZins) return System.Math.Sign(a.FixZinsSatz - b.FixZinsSatz);
        else return -1;
      }
      else
      {
        if (b.IsFixZins) return +1;
        else return 0;
      }
    }
  }
}
