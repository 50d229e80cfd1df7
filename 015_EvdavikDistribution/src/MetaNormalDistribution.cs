/*
 * Draws normal values whose mean and sigma are themselves drawn from two distributions on every
 * call, turning a uniform level from the generator into a value through norm.qnorm.
 */
namespace Evdavik.Distribution;
using Destiny;
using Errors;

public class MetaNormalDistribution : IDistribution
    {
        protected Generator m_Generator;
        public Generator Generator
        {
            get{ return m_Generator; }
            set{ m_Generator = value; }
        }

        protected readonly IDistribution m_my, m_sigma;
        
        public MetaNormalDistribution(IDistribution my, IDistribution sigma)
        {
            m_Generator = Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator();
            m_my = my; m_sigma = sigma;
        }
            public virtual double Draw()
            {
                return norm.qnorm(m_Generator.NextDouble(), m_my.Draw(), m_sigma.Draw());
            }
            public virtual double DrawLocked()
            {
                double niveau;
                // Only the uniform draw is locked on the generator; the parameter distributions
                // are read through their own DrawLocked.
                lock(m_Generator)
                    niveau = m_Generator.NextDouble();
                return norm.qnorm(niveau, m_my.DrawLocked(), m_sigma.DrawLocked());
            }
          
    }
