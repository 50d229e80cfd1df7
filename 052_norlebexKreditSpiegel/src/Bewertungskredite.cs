/*
 * Pairs a loan array with one bit per loan that marks restructuring loans; either every loan gets
 * the same flag, or loans from index sanierungab onward are marked.
 */
using System.Collections;

namespace norlebex.KreditSpiegel
{
	public class Bewertungskredite
	{
    public readonly BaseKredit[] kredite;
    public readonly BitArray Sanierung;

    /// <summary>Kredite vor sanierung.. sind nicht sanierungskredite</summary>
    public Bewertungskredite(BaseKredit[] kredite, int sanierungab)
    {
      this.kredite = kredite;
      this.Sanierung = new BitArray(kredite.Length, false);
      int i = 0;
      for (; i < sanierungab; ++i)
        Sanierung[i] = false;
      // With five loans and sanierungab 3, the bits are false, false, false, true, true.
      for (i = sanierungab; i < kredite.Length; ++i)
        Sanierung[i] = true;
    }

    public Bewertungskredite(Kreditinventar ki, bool issanierung)
    {
      this.kredite = ki.kredite;
      this.Sanierung = new BitArray(kredite.Length, issanierung);
    }
  }
}
