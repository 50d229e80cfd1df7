/*
 * Wraps a process and its argument set as an IAllocator, so the sampling machinery can get a
 * drawing function from it. The constructor rejects a null args or process and starts the
 * allocator index as invalid; the index is later set and read through IAllocator.Index. When asked
 * for an allocation skill, the sample accepts only the sampling type it was built with. The
 * drawing function it returns is the process's private allocation when the process supplies one
 * for that dispensation. Otherwise it is DrawSample, which forwards the stored arguments to the
 * process's DrawSampleX.
 */
using System;

using Evdavik.Destiny;
// using Evdavik.Summary;

namespace Evdavik.TimeSeries
{
    public sealed class ProcessSample : IAllocator
    {
        /// <summary>
        /// Supported Types of Allocations
        /// </summary>
        readonly Destiny.AllocationType m_sampling;

        /// <summary>
        /// the process to be sampled
        /// </summary>
        readonly  RFZProcess process;

        /// <summary>
        /// the parameter collection to be used
        /// </summary>
        readonly RFProcessArg args;

        /// <summary>
        /// Holds Invalid until the owner of this allocator assigns a value through
        /// IAllocator.Index.
        /// </summary>
        Int<Destiny.Dispenser> m_Index;

        public  ProcessSample(RFProcessArg args, RFZProcess process, Destiny.AllocationType sampling)
        {
            this.args=args ?? throw new ArgumentNullException("ProcessSample.args");
            this.process=process ?? throw new ArgumentNullException("ProcessSample.process");
            m_sampling = sampling;
            m_Index = Int<Destiny.Dispenser>.Invalid;	
        }
        public  override string ToString()
        {
            return string.Format("Process:{1}"
                , (string.IsNullOrEmpty(process.ID)) ? process.GetType().FullName : process.ID, process.ToString());
        }

        void DrawSample(Destiny.IDispensation sample)
        {
       		process.DrawSampleX(this.args, sample);
        }

        Destiny.AllocationSkill IAllocator.GetAllocationSkill(Destiny.AllocationType type, Destiny.IDispensation disp)
        {
            // Only the Sampling bits of the requested type are compared, so other flags in type do
            // not affect acceptance.
            if ((type & Destiny.AllocationType.Sampling) != m_sampling) throw new NotSupportedException("Processes Sampling Type not supported");
            var privateAlloc = process.PrivateAllocation(args, disp);
            // The result keeps the requested sampling bits and always adds Drawing.
            return new Destiny.AllocationSkill((type & Destiny.AllocationType.Sampling) | Destiny.AllocationType.Drawing
                , (privateAlloc == null) 
                    ? new Destiny.AllocationFunction(DrawSample)
                    : new Destiny.AllocationFunction(privateAlloc.DrawSample)
                ) ;
        }

		public Destiny.AllocationType AllocationType
		{
			get { return m_sampling; }
		}
		
		Int<Destiny.Dispenser> IAllocator.Index
		{
			get { return m_Index; }
			set { m_Index=value; }
		}
    }
}
