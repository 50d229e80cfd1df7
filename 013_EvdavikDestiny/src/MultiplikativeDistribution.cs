/*
 * Combines distributions by multiplication. Each draw of MultiplikativeDistribution2 is the
 * product of one draw from each of two distributions, MultiplikativeDistribution1 scales one
 * distribution's draw by a fixed factor, and MultiplikativeDistribution multiplies a start value
 * by one draw from every array element in order. DrawLocked takes the locked draw from every part.
 * None of them accepts a level, since Draw(double) always throws, and none holds a generator of
 * its own.
 */
using System;

namespace Evdavik.Destiny
{
    public class MultiplikativeDistribution2 : IDistribution
    {
        protected readonly IDistribution m_dist1, m_dist2;

        public MultiplikativeDistribution2(IDistribution d1, IDistribution d2)
        {
            m_dist1 = d1;
            m_dist2 = d2;
        }

        public double Draw()
        {
            // m_dist1 is evaluated before m_dist2, which fixes the order in which values are taken
            // if both use one generator.
            return m_dist1.Draw() * m_dist2.Draw();
        }
        public double Draw(double niveau)
        {
            throw new System.NotSupportedException("MultiplikativeDistribution cannot produce random number without Generator");
        }

        public double DrawLocked()
        {
            return m_dist1.DrawLocked() * m_dist2.DrawLocked();
        }
        public Generator Generator
        {
            get
            {
                return null;
            }
            set
            {
                throw new System.NotSupportedException();
            }
        }
    }
    public class MultiplikativeDistribution1 : IDistribution
    {
        protected readonly IDistribution m_dist1;
        protected readonly double m_faktor;

        public MultiplikativeDistribution1(IDistribution d1, double faktor)
        {
            m_dist1 = d1;
            m_faktor = faktor;
        }

        public double Draw()
        {
            // A factor of 0 turns every finite draw into 0, and a negative factor mirrors the
            // sign.
            return m_dist1.Draw() * m_faktor;
        }
        public double Draw(double niveau)
        {
            throw new System.NotSupportedException("MultiplikativeDistribution cannot produce random number without Generator");
        }

        public double DrawLocked()
        {
            return m_dist1.DrawLocked() * m_faktor;
        }
        public Generator Generator
        {
            get
            {
                return null;
            }
            set
            {
                throw new System.NotSupportedException();
            }
        }
    }

    public class MultiplikativeDistribution : IDistribution
    {
        protected readonly IDistribution[] m_distributions;
        protected double m_StartValue;

        public MultiplikativeDistribution(IDistribution[] distributions)
        {
            // The array is kept by reference, so later changes to the caller's array show up in
            // the draws; the start value defaults to 1.
            m_distributions = distributions;
            m_StartValue = 1;
        }

        public MultiplikativeDistribution(IDistribution[] distributions, double StartValue)
        {
            // A null array or any null element is rejected here, before any draw can reach it.
            if (distributions == null)
                throw new System.ArgumentException("MultipicativeDistribution.distributions");
            foreach (var distribution in distributions)
            {
                if (distribution == null)
                {
                    throw new System.ArgumentException("distribution==null");
                }
            }
            m_distributions = distributions;
            m_StartValue = StartValue;
        }

        public double Draw()
        {
            // An empty array returns the start value unchanged; start 2 with draws 3 and 0.5 gives
            // 2 * 3 * 0.5 = 3.
            double d = m_StartValue;
            for (int i = 0; i < m_distributions.Length; ++i)
                d *= m_distributions[i].Draw();
            return d;
        }

        public double Draw(double niveau)
        {
            throw new System.NotSupportedException("MultiplikativeDistribution cannot produce random number without Generator");
        }

        public double DrawLocked()
        {
            double d = m_StartValue;
            // Same product as Draw, but each factor comes from the locked draw of its
            // distribution.
            for (int i = 0; i < m_distributions.Length; ++i)
                d *= m_distributions[i].DrawLocked();
            return d;
        }
        public Generator Generator
        {
            get
            {
                return null;
            }
            set
            {
                throw new System.NotSupportedException();
            }
        }
    }
}
