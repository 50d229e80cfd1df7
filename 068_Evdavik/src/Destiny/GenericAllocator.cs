/*
 * Adapts an IDistribution into an allocator that fills one dispensation slot, and keeps one
 * sampler buffer per thread. Create reuses the distribution when it already is an allocator. Index
 * must be assigned through IAllocator before GetAllocationSkill or its delegates run, since each
 * path uses the slot at that index.
 */
using System;
using System.Collections.Generic;
using Evdavik.Sim;

namespace Evdavik.Destiny
{
    public class GenericAllocator : IAllocator, ISampleBufferProvider
    {
        protected IDistribution m_distribution;
        private Int<Dispenser> _Index;
        protected List<ISampler> m_sample = new List<ISampler>(); 

		public GenericAllocator(IDistribution distribution)
		{
			m_distribution = distribution;
            ((IAllocator)this).Index = Int<Dispenser>.Invalid;
        }

        public override String ToString()
        {
            return String.Format("{0} Distribution={1}", "GenericAllocator", m_distribution);
        }

        public static IAllocator Create(IDistribution distribution) {
            return distribution as IAllocator ?? new GenericAllocator(distribution);
            }

	    public IDistribution Distribution {
            get { return m_distribution; }
	        }

        #region IAllocator Member

        Int<Dispenser> IAllocator.Index {
            get { return _Index; }
            set { _Index = value; }
            }

        protected void DrawSample(IDispensation rp)
        { rp[this._Index] = m_distribution.Draw();
            }

        protected void DrawSampleLocked(IDispensation rp)
        { rp[this._Index] = m_distribution.DrawLocked();
            }

        protected void ModifySampleInputUniform(IDispensation rp) 
        { rp[this._Index] = m_distribution.Draw(rp[this._Index]);
            }

        public virtual AllocationType AllocationType 
        { get { return AllocationType.Drawing | AllocationType.Modifying | AllocationType.InputUniform; }
            }

        /// <summary>
        /// Checks run from most to least specific. With Drawing, DirectSampling plus DrawLocked
        /// wins, then DrawLocked, then DirectSampling, then plain drawing; for example,
        /// Drawing|DrawLocked yields DrawSampleLocked. Direct sampling binds the delegate to the
        /// sampler of the poll that is current at this call.
        /// </summary>
        public virtual AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp)
        {   if (type.HasFlag(AllocationType.Drawing))
            {   if (type.HasFlag(AllocationType.DirectSampling) & type.HasFlag(AllocationType.DrawLocked))
                    return new AllocationSkill(AllocationType.Drawing | AllocationType.DirectSampling, ((IDrawingSampler)disp.CurrentPoll.RandomSample[this._Index]).DrawLocked);
                if (type.HasFlag(AllocationType.DrawLocked))
                    return new AllocationSkill(AllocationType.Drawing | AllocationType.DrawLocked, DrawSampleLocked);
                if (type.HasFlag(AllocationType.DirectSampling))
                    return new AllocationSkill(AllocationType.Drawing | AllocationType.DirectSampling, ((IDrawingSampler)disp.CurrentPoll.RandomSample[this._Index]).Draw);
                return new AllocationSkill(AllocationType.Drawing, DrawSample);
                }
            // HasFlag with the combined value needs both Modifying and InputUniform; either alone
            // falls through to the exception.
            if (type.HasFlag(AllocationType.Modifying | AllocationType.InputUniform))
                return new AllocationSkill(AllocationType.Modifying | AllocationType.InputUniform, ModifySampleInputUniform);
            throw new NotSupportedException("drawing or modifying must be specified");
            }

        #endregion

        public ISampler CreateBuffer(ICompetence cpt)
        {
            // Returns the cached sampler for the caller's thread, or creates one whose Competence
            // sets only the thread, leaving period and alternative at -1.
            foreach (var s in m_sample)
                if (s.Competence.Thread == cpt.Thread)
                    return s;
            var res = new SimpleDrawingSampler(m_distribution, new Competence(){Thread = cpt.Thread});
            m_sample.Add(res);
            return res;
            }

        #region ISampleBufferProvider Member
        public SamplerStyle StyleOfSampler => SamplerStyle.SimpleDouble;
        #endregion
    }
}
