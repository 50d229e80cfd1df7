/*
 * Abstract simulation effect that holds the threaded risk-factor inventory. When positions are
 * claimed, it registers its Wirkungsposition as an additive target with rank ushort.MaxValue.
 */
using System;
using Evdavik.Destiny;
using Evdavik.Sim;

namespace norlebex.Risikofaktor
{
    public abstract class Derivat : Effect
    {
        protected readonly IThreadedFaktoreninventar m_faktoren;
        protected abstract string Wirkungsposition { get; }

        protected Derivat(IThreadedFaktoreninventar faktoren)
        {
            m_faktoren = faktoren ?? throw new ArgumentNullException("Risikofaktoren");
        }

        public override void Claim(Evdavik.Properties.EffectedPositions ep)
        {
            // The base claims are kept, and this derivative's own additive position is added to
            // them.
            base.Claim(ep);
            ep.Add(Wirkungsposition, Evdavik.Properties.op.Add, ushort.MaxValue);
        }
    }
}
