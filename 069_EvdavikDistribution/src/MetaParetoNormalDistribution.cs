/*
 * Samples a normal distribution whose tails beyond a quantile boundary are replaced by power
 * tails, with mean, spread, boundary and exponent each drawn from their own IDistribution. Draw
 * and DrawLocked differ only in how the uniform level and parameters are obtained, then both hand
 * off to the static Draw.
 */
using System;
using System.Xml.Serialization;
// using Evdavik.Base;
// using Evdavik.Bedrock;
// using Evdavik.Bedrock.Control.Dialog;
// using Evdavik.Bedrock.Control.ToolStrip;
// using Evdavik.Bedrock.Info;
// using Evdavik.Bedrock.Module;
// using Evdavik.Controls;
using Evdavik.Destiny;
// using Evdavik.Destiny.Illustration;

namespace Evdavik.Distribution
{
    public class MetaParetoNormalDistribution : MetaNormalDistribution
    {
        public MetaParetoNormalDistribution(IDistribution my, IDistribution sigma, IDistribution potenz, IDistribution grenze) : base(my, sigma)
        {
            m_potenz = potenz;
            m_grenze = grenze;
            // The exponent is passed as a request rather than a value, so it is only drawn when a
            // sample lands in a tail.
            m_DrawPotenz = new DistributionRequest(m_potenz);
            m_DrawLockedPotenz = new LockedDistributionRequest(m_potenz);
        }

        public override double Draw()
        {
            return Draw(m_Generator.NextDouble(),
                        m_my.Draw(),
                        m_sigma.Draw(),
                        m_grenze.Draw(),
                        m_DrawPotenz);
        }

        public override double DrawLocked()
        {
            Double padding;
            lock (m_Generator)
            {
                padding = m_Generator.NextDouble();
            }
            return Draw(padding,
                        m_my.DrawLocked(),
                        m_sigma.DrawLocked(),
                        m_grenze.DrawLocked(),
                        m_DrawLockedPotenz);
        }

        public static double Draw(double niveau,
                                  Double mu, Double sigma,
                                  Double grenze, IRandomRequest potenz)
        {
            // laenge is the tail mass on each side, folded to at most one half; grenze 0.05 or
            // 0.95 both give 0.05, so levels below 0.05 take the lower tail and from 0.95 the
            // upper tail. Exactly 0.5 becomes 0.49999, keeping a narrow middle band.
            Double laenge = grenze == 0.5 ? 0.49999 : grenze > 0.5 ? 1.0 - grenze : grenze;
            if (niveau < laenge)
            {
                // Mirrors the upper tail around mu; at niveau equal to laenge it returns mu -
                // qnorm(1-laenge)*sigma.
                return 2 * mu - (mu + norm.qnorm(1 - laenge) * sigma) * Math.Pow(laenge / niveau, 1 / potenz.Draw());
            }
            else if (niveau < 1 - laenge)
            {
                return norm.qnorm(niveau, mu, sigma);
            }
            else
            {
                return (mu + norm.qnorm(1 - laenge) * sigma) * Math.Pow(laenge / (1 - niveau), 1 / potenz.Draw());
            }
        }
        private IDistribution m_potenz;
        private IDistribution m_grenze;
        private IRandomRequest m_DrawPotenz;
        private IRandomRequest m_DrawLockedPotenz;
    }
}
