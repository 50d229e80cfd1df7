/*
 * Adapts a normal distribution to the allocator interface. GetAllocationSkill reads the requested
 * AllocationType flags and returns a delegate that rewrites one slot of the dispensation, the slot
 * at Index. Depending on the flags, the delegate draws a fresh value, passes the stored value as a
 * level to Distribution.Draw, shifts and scales a standard normal value by my and sigma, or turns
 * a normal value into its uniform level with pnorm. Index starts as Invalid and must be set before
 * any returned delegate runs. CreateBuffer keeps one SimpleSampler per thread and period pair in a
 * list held by the instance.
 */
using System;
using System.Collections.Generic;
using Evdavik.Sim;

namespace Evdavik.Destiny
{
	public class NormalAllocation : IAllocator, ISampleBufferProvider
	{
        public string Name { get; set; }
        public IDistribution Distribution { get; }
        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;

		public NormalAllocation(IDistribution normal, double my, double sigma)
		{
			Distribution = normal;
			Index = Int<Dispenser>.Invalid;
			m_sigma = sigma;
			m_my = my;
		}
		public NormalAllocation(IDistribution normal, double my, double sigma, string name)
		{
			Distribution = normal;
			Index = Int<Dispenser>.Invalid;
			Name = name;
			m_sigma = sigma;
			m_my = my;
		}
		
		public override string ToString() => $"{nameof(NormalAllocation)} N({m_my}, {m_sigma})";

		public AllocationType AllocationType => AllocationType.Drawing | AllocationType.Modifying | AllocationType.InputUniform | AllocationType.InputNormal | AllocationType.OutputUniform | AllocationType.OutputNormal;
        /// <summary>
        /// Drawing is checked before Modifying, and within Modifying InputNormal is checked before
        /// InputUniform. A skill with a null delegate leaves the stored value untouched.
        /// </summary>
        public AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp)
		{
			if (type.HasFlag(AllocationType.Drawing)) return new AllocationSkill(AllocationType.Drawing | AllocationType.OutputNormal, DrawSample);

			if (type.HasFlag(AllocationType.Modifying))
			{
				if (type.HasFlag(AllocationType.InputNormal))
				{
					// Output is masked, so only an exact OutputUniform request selects pnorm. Any
					// other combination of output bits falls through to the normal-output cases.
					if ((type & AllocationType.Output) == AllocationType.OutputUniform)
						return new AllocationSkill(AllocationType.Modifying | AllocationType.InputNormal | AllocationType.OutputUniform, ModifyOutputUniform);

					// With my = 0 and sigma = 1 the affine step would map x to 0 + 1*x, so no
					// modifying delegate is returned at all.
					if (m_my == 0 && m_sigma == 1)
						return new AllocationSkill(AllocationType.Modifying | AllocationType.InputNormal | AllocationType.OutputNormal, null);
					return new AllocationSkill(AllocationType.Modifying | AllocationType.InputNormal | AllocationType.OutputNormal, ModifyInputNormal);
				}
				else if (type.HasFlag(AllocationType.InputUniform))
				{
					// Uniform in and uniform out returns a null delegate, so the stored level is
					// kept as it is.
					if ((type & AllocationType.Output) == AllocationType.OutputUniform)
						return new AllocationSkill(AllocationType.Modifying | AllocationType.InputUniform | AllocationType.OutputUniform, null);

					return new AllocationSkill(AllocationType.Modifying | AllocationType.InputUniform | AllocationType.OutputNormal, ModifyInputUniform);
				}
				else throw new InvalidOperationException("no input type specified, when modifying a number");
			}
			else throw new InvalidOperationException("no allocation type specified, not drawing or modifying");
		}

        private void DrawSample(IDispensation rp) => rp[Index] = Distribution.Draw();
        private void ModifyInputUniform(IDispensation rp) => rp[Index] = Distribution.Draw(rp[Index]);
        /// <summary>
        /// Example: with my 10 and sigma 2, a stored value of 1.5 becomes 10 + 2*1.5 = 13.
        /// </summary>
        private void ModifyInputNormal(IDispensation rp) => rp[Index] = m_my + m_sigma * rp[Index];
        private void ModifyOutputUniform(IDispensation rp) => rp[Index] = norm.pnorm(rp[Index]);

		private double m_my;
		private double m_sigma;
        protected List<ISampler> m_sample = new List<ISampler>();

        /// <summary>
        /// One sampler per thread and period is reused. The new sampler stores both the thread and
        /// the period, so a later lookup for the same pair matches it.
        /// </summary>
        public ISampler CreateBuffer(ICompetence cp)
		{
			// Linear search, so its cost grows with the number of thread and period pairs already
			// seen.
			foreach (ISampler sampler in m_sample)
				if (sampler.Competence.thread == cp.thread && sampler.Competence.period == cp.period) return sampler;
			// The new Competence copies only thread and period from cp, so no other field of cp is
			// carried over.
			var sample = new SimpleSampler(new Sim.Competence() { thread = cp.thread, period = cp.period });
			m_sample.Add(sample);
			return sample;
        }

		public SamplerStyle StyleOfSampler => 	SamplerStyle.SimpleDouble;
    }
}
