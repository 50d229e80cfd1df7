using System;
using Evdavik.Destiny;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Metanormal erzeugt eine normalverteilte Zufallsvariable, deren Erwartungswert und Standardabweichung 
    /// ihrerseits aus Verteilungen gezogen werden.
    /// </summary>
    public class MetaNormalDistribution : IDistribution
    {
        /// <summary>
        /// Every draw takes fresh values from m_my and m_sigma, so neither parameter stays fixed
        /// between draws.
        /// </summary>
        protected readonly IDistribution m_my;
        protected readonly IDistribution m_sigma;


        protected Generator m_Generator;
        

        public Generator Generator
        { 
            get => m_Generator;
            set => m_Generator = value; 
        }

        public MetaNormalDistribution(IDistribution my, IDistribution sigma)
        {
            // Starts on the default generator. The Generator property can replace it.
            m_Generator = Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();
            m_my = my;
            m_sigma = sigma;
        }

        /// <summary>
        /// Ziehe ohne locken.
        /// </summary>
        /// <returns></returns>
        public virtual double Draw() => norm.qnorm(m_Generator.NextDouble(), m_my.Draw(), m_sigma.Draw());

        /// <summary>
        /// Ziehe unter locken.
        /// </summary>
        /// <returns></returns>
        public virtual double DrawLocked()
        {
            double d;
            // Only the own uniform is taken under the lock. The lock is released before the nested
            // DrawLocked calls, which take their own locks.
            lock (m_Generator)
            {
                d = m_Generator.NextDouble();
            }
            // Arguments are evaluated left to right: the own uniform is taken first, then m_my,
            // then m_sigma. Reordering changes which random value feeds which parameter.
            return norm.qnorm(d, m_my.DrawLocked(), m_sigma.DrawLocked());
        }

        /// <summary>
        /// Wird an dieser Stelle nicht benutzt, daher nicht unterstützt.
        /// </summary>
        /// <param name="niveau"></param>
        /// <returns></returns>
        public double Draw(double niveau)
        {
            throw new NotSupportedException();
        }
    }

    public class MetaNormalAllocator : IAllocator
    {
        /// <summary>
        /// Stays Invalid until the owner assigns a slot. Both DrawSample and ModifySample write to
        /// this index.
        /// </summary>
        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;

        protected readonly Int<Dispenser> m_SigmaIndex;

        protected readonly StandardNormalDistribution m_normal;

        public MetaNormalAllocator(Int<Dispenser> SigmaIndex)
        {
            m_normal = new StandardNormalDistribution();
            m_SigmaIndex = SigmaIndex;
        }
        /// <summary>
        /// Zero-mean normal scaled by the sigma already in the sample, so the slot at m_SigmaIndex
        /// must be filled first. Example: a standard draw of 1.2 with sigma 50 stores 60.
        /// </summary>
        public void DrawSample(IDispensation sample) => sample[Index] = m_normal.Draw() * sample[m_SigmaIndex];
        /// <summary>
        /// Scales the stored number in place. Running it twice on the same poll multiplies by sigma
        /// twice.
        /// </summary>
        public void ModifySample(IDispensation sample) => ((IDoubleSampler)sample.CurrentPoll.RandomSample[Index]).number *= sample[m_SigmaIndex];

        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            // Analyse is tested first, so any request containing it throws even if PerRun is also
            // set. PerRun is tested before PerPoll and wins when both are set.
            // (Destiny's current names: PerRun is Drawing, PerPoll is Modifying; Analyse is gone.)
            if (type.HasFlag(AllocationType.Drawing))
                return new AllocationSkill(AllocationType.Drawing, DrawSample);
            if (type.HasFlag(AllocationType.Modifying))
                return new AllocationSkill(AllocationType.Modifying, ModifySample);
            throw new InvalidOperationException();
        }
        public AllocationType AllocationType => AllocationType.Drawing | AllocationType.Modifying;
    }
}
