/*
 * Samples a triangular distribution whose min, mode and max are themselves drawn from
 * IDistributions on every sample, then turned into a value by inverting the triangular
 * distribution function at a uniform level from the Generator.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;
using teldarel.classes;
using teldarel.common;
using Evdavik.Base;
using Evdavik.Destiny;

namespace Evdavik.Distribution
{
    public class MetaTriangularDistribution : IDistribution
    {
        public struct specification
        {
            public Double min;
            public Double mod;
            public Double max;
        }
        protected readonly IDistribution m_min;
        protected readonly IDistribution m_mod;
        protected readonly IDistribution m_max;

        public MetaTriangularDistribution(IDistribution min,
                                          IDistribution mod,
                                          IDistribution max)
        {
            // The generator is fetched from the central Randomizer before the arguments are
            // checked.
            m_Generator = Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator();
            if (min == null)
            {
                throw new ArgumentNullException("min");
            }
            if (mod == null)
            {
                throw new ArgumentNullException("mod");
            }
            if (max == null)
            {
                throw new ArgumentNullException("max");
            }
            m_min = min;
            m_max = max;
            m_mod = mod;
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

        public virtual double Draw()
        {
            specification spez;
            spez.min = m_min.Draw();
            spez.mod = m_mod.Draw();
            spez.max = m_max.Draw();
            return Draw(m_Generator.NextDouble(), spez);
        }

        /// <summary>
        /// Parameters use their own DrawLocked; only the NextDouble call is locked on the generator
        /// object, so callers sharing it serialize just that step.
        /// </summary>
        public double DrawLocked()
        {
            Double padding;
            specification spez;
            spez.min = m_min.DrawLocked();
            spez.mod = m_mod.DrawLocked();
            spez.max = m_max.DrawLocked();
            lock (m_Generator)
                padding = m_Generator.NextDouble();
            return Draw(padding, spez);
        }

        /// <summary>
        /// Inverse of the triangular distribution function: levels up to (mod-min)/(max-min) fall
        /// left of the mode. E.g. min 0, mod 1, max 4: level 0.25 gives 0+sqrt(0.25*1*4) = 1, level
        /// 1 gives 4. If all three are equal the ratio is NaN, the test fails and max is returned.
        /// </summary>
        public static double Draw(double niveau, specification spec)
        {
            Double laenge = spec.max - spec.min;
            Double laengeModal = spec.mod - spec.min;
            if (niveau <= laengeModal / laenge)
            {
                return spec.min + Math.Sqrt(niveau * laengeModal * laenge);
            }
            else
            {
                return spec.max - Math.Sqrt((niveau - 1) * (spec.mod - spec.max) * laenge);
            }
        }
        public override string ToString()
        {
            return string.Empty;
        }

        public int MinimumSample()
        {
            return 10000;
        }

        protected Generator m_Generator;
    }
}
