/*
 * Normal distribution whose draws map a uniform number, or a given level, through the normal
 * quantile with mean Mu and standard deviation Sigma. Create chooses the simplest representation
 * for the given parameters, and the property setters check their values only after storing them.
 */
using Evdavik.Algebra;
using Evdavik.Numerics;
using Evdavik.Basics;
using static Evdavik.Central;
using System;
using System.Windows.Forms;

namespace Evdavik.Destiny
{
    public class NormalDistribution : IDistribution
    {
        protected Generator m_Generator;
        protected double m_mu, m_sigma;
        protected string msg;

        /// <summary>
        /// Wir erzeugen eine Standardnormalverteilung
        /// N(0,1)
        /// </summary>
        public NormalDistribution()
        {
            // Takes the default generator from the central randomizer; Mu keeps its default 0.
            m_Generator = Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();
            m_sigma = 1;
        }

        /// <summary>
        /// Sigma 0 gives a Constant at mu, mu 0 gives a NormalDistributionMy0 with only Sigma set,
        /// and otherwise a full NormalDistribution is built; a negative sigma reaches the Sigma
        /// setter and throws there.
        /// </summary>
        static public IDistribution Create(double mu, double sigma)
        {
            if (sigma == 0)
                return new Constant(mu);
            if (mu == 0)
                return new NormalDistributionMy0() { Sigma = sigma };
            return new NormalDistribution() { Mu = mu, Sigma = sigma };
        }

        public Generator Generator
        {
            get
            {
                return m_Generator;
            }
            set
            {
                m_Generator = value;
            }
        }

        public double Mu
        {
            get
            {
                return m_mu;
            }
            set
            {
                // The value is stored before the check, so NaN or infinity is kept after the
                // message box is closed.
                m_mu = value;

                if (m_mu.IsNaNOrInfinity())
                {
                    msg = string.Format("Erwartungswert ist n.def; Invalid Parameter einer Normalverteilung! Bitte korrigieren Sie Ihre Eingaben", new object[] { });
                    System.Windows.Forms.MessageBox.Show(msg, "Fehler", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                }
            }
        }
        public double Sigma
        {
            get
            {
                return m_sigma;
            }
            set
            {
                // Stored before validation, so when the exception is thrown the distribution
                // already holds the rejected sigma.
                m_sigma = value;

                if (!m_sigma.IsNonNegativeNumber())
                {
                    msg = string.Format("Standardabweichung < 0; Invalid Parameter einer Normalverteilung! Bitte korriegieren Sie Ihre Eingaben", new object[] { });
                    throw new LocalUserUIException(new ArgumentException(msg));
                }
            }
        }

        public virtual double DrawLocked()
        {
            double rand;
            // Only the uniform draw is taken under the generator lock; the quantile is computed
            // outside it.
            lock (m_Generator)
            {
                rand = m_Generator.NextDouble();
            }
            return norm.qnorm(rand, m_mu, m_sigma);
        }
        public virtual double Draw()
        {
            return norm.qnorm(m_Generator.NextDouble(), m_mu, m_sigma);
        }
        public virtual double Draw(double niveau)
        {
            return norm.qnorm(niveau, m_mu, m_sigma);
        }
    }
}
