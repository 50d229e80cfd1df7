/*
 * Precomputes ten cumulative discount factors from yearly rates, weighting the first year by the
 * overhang.
 */
using System;
using System.Linq;
using norlebex.Divers;
using teldarel.data;
using System.Windows.Forms;
using Evdavik.Documents;

namespace norlebex.KreditSpiegel
{
	public class DiskontParam
	{
    // kumuliert in diskontfaktoren
    public readonly double[] diskontkum;
    public readonly double[] diskont;
    public readonly double ueberhang;

    public DiskontParam(double[] diskont, double ueberhang)
    {
      this.diskont = diskont;
      this.ueberhang = Math.Max(-1, Math.Min(1, ueberhang));
      this.diskontkum = new double[10];
      // ueberhang is limited to −1..1 and shortens or lengthens the first exponent: rate 0.04 with
      // ueberhang 0.5 gives 1.04^0.5 ≈ 1.0198, and a next rate of 0.05 gives ≈ 1.0708; diskont
      // needs at least ten entries.
      diskontkum[0] = Math.Pow(1 + diskont[0], 1 - this.ueberhang /* durch mehr/weniger dis/aufzinsung wird gewichtung ermittelt */);
      for (int i = 1; i <= 9; ++i)
        diskontkum[i] = diskontkum[i - 1] * (1 + diskont[i]);
    }
  }
}
