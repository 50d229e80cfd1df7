/*
 * Scales the values of a set of positions by a factor that starts at 1. It can copy the scaled
 * values from one provider to another, or multiply a provider in place, and it reports the
 * positions it writes.
 */
using Evdavik.Properties;
using System;
using System.CodeDom.Compiler;

namespace Evdavik.Sim
{
    public class Multiplier
    {
        protected readonly IMultiply m_multiplier;
        private double factor1 = 1.0;
        protected readonly IMul m_mul;

        /// <summary>
        /// Binds the multiply to the template and builds the in-place multiplier; the two-argument
        /// constructor leaves m_mul null.
        /// </summary>
        public Multiplier(IMultiply multiplier, IReadonlyTemplate boundingTemplate, int thread)
            : this(multiplier, thread)
        {
            m_multiplier.ChangeTemplate(boundingTemplate);
            m_mul = m_multiplier.GetMul();
        }
        public Multiplier(IMultiply multiplier, int thread)
        {
            m_multiplier = multiplier;
        }

        public double factor { get { return factor1; } set { factor1 = value; } }

        public override string ToString()
        {
            return string.Format("{1}: via {2} : Factor={0}", factor,m_multiplier,m_mul);
        }

        /// <summary>
        /// Kopiert die multiplizierten Werte
        /// </summary>
        public void Multiply(PropertyProvider source, PropertyProvider dest)
        {
            m_multiplier.CopyMultiply(source,factor,dest);
        }

        public void MultiplyFast(PropertyProvider source, PropertyProvider dest)
        {
            m_multiplier.CopyMultiplyFast(source, factor, dest);
        }

        public void SelfMultiply(PropertyProvider source)
        {
            // m_mul is built only by the three-argument constructor; without it, in-place
            // multiplication throws an exception that names the multiply.
            if(m_mul==null)
                throw new InvalidOperationException(string.Format("Creating Multiplier for {0} failed",m_multiplier));

            m_mul.Mul(source,factor);

        }

        public void Claim(EffectedPositions ep)
        {
            // Compound multiplies claim their root positions by name, and other multiplies claim
            // each item from EffectedItems. Every claim is a write, with ushort.MaxValue as the
            // third argument.
            var mp = m_multiplier as MultiplyParticels;

            if (mp != null)
                foreach (IPosition position in mp.roots)
                    ep.Add(position.Name, op.write, ushort.MaxValue);
            else
                foreach(var p in m_multiplier.EffectedItems())
                    ep.Add(p, op.write, ushort.MaxValue);
        }
    }
}
