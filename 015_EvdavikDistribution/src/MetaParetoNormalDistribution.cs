/*
 * Splices a normal body between two power-law tails, with mu, sigma and the cut-off grenze drawn
 * per call and the tail exponent drawn through a request, plain or locked to match the calling
 * path.
 */
namespace Evdavik.Distribution;
using System;
using Destiny;
/// <summary>
/// IDistribution mit Normalverteilung und Meta-Parameter (Sigma)
/// </summary>
public class MetaParetoNormalDistribution : MetaNormalDistribution
{
    private IDistribution m_potenz;
    private IDistribution m_grenze;
    private IRandomRequest m_DrawPotenz;
    private IRandomRequest m_DrawLockedPotenz;

    public MetaParetoNormalDistribution(IDistribution my, IDistribution sigma, IDistribution potenz, IDistribution grenze)
      : base(my, sigma)
    {
            m_potenz = potenz;
            m_grenze = grenze;
              m_DrawPotenz = new DistributionRequest(m_potenz);
              m_DrawLockedPotenz = new LockedDistributionRequest(m_potenz);
    }
    public override double Draw()
    {
            return Draw(m_Generator.NextDouble(), m_my.Draw(), m_sigma.Draw(), m_grenze.Draw(), m_DrawPotenz);
    }
    public override double DrawLocked()
    {
        double niveau;
        lock(m_Generator)
            niveau = m_Generator.NextDouble();
        return Draw(niveau, m_my.DrawLocked(), m_sigma.DrawLocked(), m_grenze.DrawLocked(), m_DrawLockedPotenz);
    }
    /// <summary>
    /// Draw anbringen.
    /// </summary>
    /// <param name="niveau"></param>
    /// <param name="mu">mu</param>
    /// <param name="sigma">Sigma</param>
    /// <param name="grenze">Begrenzung</param>
    /// <param name="potenz">Exponent</param>
    public static double Draw(double niveau, double mu, double sigma, double grenze, IRandomRequest potenz)
    {
      // grenze folds to a tail probability of at most 0.5, so 0.9 and 0.1 both give pr 0.1; 0.5
      // becomes 0.49999, leaving a narrow normal band around the median.
      double pr = (grenze == 0.5) ? 0.49999 : ((grenze > 0.5) ? (1 - grenze) : grenze);
      if (niveau < pr)
      {
        // The lower tail mirrors the upper one around mu. For example, with pr 0.1 and a drawn
        // potenz 2, niveau 0.05 scales the anchor mu + qnorm(1 - pr) * sigma by sqrt(2) ≈ 1.414,
        // while at niveau = pr the factor is 1.
        return 2 * mu - (mu + norm.qnorm(1 - pr) * sigma) * Math.Pow(pr / niveau, 1.0/potenz.Draw());
      }
      else if (niveau < 1 - pr)
      {
        return norm.qnorm(niveau, mu, sigma);
      }
      else
        return (mu + norm.qnorm(1 - pr) * sigma) * Math.Pow(pr / (1 - niveau), 1.0/potenz.Draw());
    }


}
