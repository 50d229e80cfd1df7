/*
 * Wraps an IDistribution as an allocator that fills one slot of a dispensation, at the Index the
 * caller assigns. GetAllocationSkill returns a delegate picked from the requested flags. The
 * delegate is either a method here that writes a fresh or transformed draw into the slot, or a
 * Draw method of the current poll's sampler at that slot. CreateBuffer caches one
 * SimpleDrawingSampler per thread, and the three request classes adapt a distribution or a slot to
 * IRandomRequest.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Evdavik.Sim;

namespace Evdavik.Destiny
{
	public struct AllocationSkill
	{
		public readonly AllocationFunction allocation;
		public readonly AllocationType allocationType;
		public readonly double ConstValue;

		public AllocationSkill(AllocationType skill, AllocationFunction allocation)
			: this(skill, allocation, double.NaN)
		{}

		public AllocationSkill(AllocationType skill, AllocationFunction allocation, double constant) 
		{
			// The flags of skill inside the DrawOrModify mask must be neither none nor all of
			// them, otherwise the constructor throws.
			if ((skill&AllocationType.DrawOrModify) == 0 || (skill&AllocationType.DrawOrModify) == AllocationType.DrawOrModify)
				throw new ArgumentException("AllocationSkill must specify either Drawing, or Modifying");
			this.allocation = allocation;
			this.allocationType = skill;
			this.ConstValue = constant;
		}
	}

	public class GenericAllocator : IAllocator, ISampleBufferProvider
	{
		protected IDistribution m_distribution;

		public GenericAllocator(IDistribution distribution)
		{
			m_distribution = distribution;
			((IAllocator)this).Index = Int<Dispenser>.Invalid;
		}

		public override string ToString()
		{
			return string.Format("{0} Distribution={1}", nameof(GenericAllocator), this.m_distribution);
		}

		public static IAllocator Create(IDistribution distribution)
		{
			// A distribution that already is an allocator is returned unwrapped.
			var rv = distribution as IAllocator;
			if (rv != null)
				return rv;
			else
				return new GenericAllocator(distribution);
		}

		public IDistribution Distribution
		{
			get { return m_distribution;}
		}

		#region IAllocator Members

		private Int<Dispenser> _Index;
		Int<Dispenser> IAllocator.Index 
		{	get { return _Index;} 
			set { _Index = value;}
		}


		protected void DrawSample(IDispensation rp)
		{
			rp[_Index] = m_distribution.Draw();
		}
		protected void DrawSampleLocked(IDispensation rp)
		{
			rp[_Index] = m_distribution.DrawLocked();
		}

		protected void ModifySampleInputUniform(IDispensation rp)
		{
			rp[_Index] = m_distribution.Draw(rp[_Index]);
		}

		public virtual AllocationType AllocationType 
		{
			get {
				return AllocationType.Drawing | AllocationType.Modifying | AllocationType.InputUniform;
			}
		}

		public virtual AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp)
		{
			// Drawing is tested before Modifying, so a request with both gets a drawing skill.
			// Inside it the order is DirectSampling with DrawLocked, then DrawLocked, then
			// DirectSampling, then a plain draw.
			if (type.HasFlag(AllocationType.Drawing))
			{
				if (type.HasFlag(AllocationType.DirectSampling) && type.HasFlag(AllocationType.DrawLocked))
				{
					// The direct variants bind to the sampler at _Index in the current poll, which
					// must be an IDrawingSampler or the cast throws.
					return new AllocationSkill(AllocationType.Drawing|AllocationType.DirectSampling, ((IDrawingSampler)disp.CurrentPoll.RandomSample[_Index]).DrawLocked);
				}
				else if (type.HasFlag(AllocationType.DrawLocked)) 
				{
					return new AllocationSkill(AllocationType.Drawing|AllocationType.DrawLocked, DrawSampleLocked);
				}
				else if (type.HasFlag(AllocationType.DirectSampling))
				{
					return new AllocationSkill(AllocationType.Drawing | AllocationType.DirectSampling, ((IDrawingSampler)disp.CurrentPoll.RandomSample[_Index]).Draw);
				} 
				else 
					return new AllocationSkill(AllocationType.Drawing, DrawSample);
			}
			else if (type.HasFlag(AllocationType.Modifying|AllocationType.InputUniform)) 
			{
				return new AllocationSkill(AllocationType.Modifying|AllocationType.InputUniform, ModifySampleInputUniform);
			} 
			else 
				throw new NotSupportedException("drawing or modifying must be specified");
		}
		#endregion

		#region ISampleBufferProvider Members

		protected List<ISampler> m_sample = new List<ISampler>();

		public ISampler CreateBuffer(ICompetence cpt)
		{
			SimpleDrawingSampler sample;

			foreach (var item in m_sample)
			{
				if (item.Competence.thread == cpt.thread)
					return item;
			}

			// Only the thread is copied; period and alternative stay -1 from the default
			// constructor.
			sample = new SimpleDrawingSampler(this.m_distribution, new Competence { thread = cpt.thread });
			this.m_sample.Add(sample);
			return sample;
		}

		public SamplerStyle StyleOfSampler { get { return SamplerStyle.SimpleDouble; } }

		#endregion
	}

	public class DistributionRequest : IRandomRequest
	{
		readonly IDistribution m_dist;
		public DistributionRequest(IDistribution dist)
		{
			m_dist = dist;
		}
		public double Draw()
		{
			return m_dist.Draw();
		}
	}

	public class LockedDistributionRequest : IRandomRequest
	{
		readonly IDistribution m_dist;
		public LockedDistributionRequest(IDistribution dist)
		{
			m_dist = dist;
		}
		public double Draw()
		{
			return m_dist.DrawLocked();
		}
	}

	public class DispensationRequest : IRandomRequest
	{
		readonly IDispensation m_sample;
		readonly Int<Dispenser> m_index;

		public DispensationRequest(IDispensation sampler, Int<Dispenser> index)
		{
			m_sample = sampler;
			m_index = index;
		}

		public double Draw()
		{
			// Reads the value already in the slot; nothing is drawn.
			return m_sample[m_index];
		}
	}
}
