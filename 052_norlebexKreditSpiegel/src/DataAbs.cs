/*
 * Holds read-only inputs for an ABS calculation: nominal, per-year shares, a year range, a credit
 * threshold and the rating measure.
 */
namespace norlebex.KreditSpiegel
{
  public class DataAbs
  {
    internal readonly int beginyear;
    internal readonly double bonitaetsgrenze;
    internal readonly int endyear;
    internal readonly DispoKennzahl evaluation;
    internal readonly double nominal;
    internal readonly double[] yearshare;

    public DataAbs(double nominal, double[] yearshare, double bonitaetsgrenze, int beginyear, int endyear, DispoKennzahl evaluation)
    {
      this.nominal = nominal;
      this.yearshare = yearshare;
      // The threshold is stored with its sign flipped when the measure reports GrossesRatingIsAAA.
      this.bonitaetsgrenze = evaluation.GrossesRatingIsAAA ? -bonitaetsgrenze : bonitaetsgrenze;
      this.endyear = endyear;
      this.beginyear = beginyear;
      this.evaluation = evaluation;
    }
  }
}
