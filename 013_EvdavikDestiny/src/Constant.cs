/*
 * Wraps one fixed number so it can be used wherever a distribution, allocator, sample-buffer
 * provider or value range is expected. Every draw returns that number, with or without a level and
 * with or without locking, and the range has it as both minimum and maximum. As an allocator it
 * reports drawing and constant types and writes the number into the dispensation slot named by
 * Index. As a buffer provider it keeps one SimpleSampler per thread. The sampler is created on the
 * first request from a thread, and later requests from that thread get the same one.
 */
using System;
using System.Collections.Generic;
using Evdavik.Sim;
using System.CodeDom.Compiler;
using System.Diagnostics;

namespace Evdavik.Destiny
{
    /// <summary>
    /// Distribution to retrieve simple constants
    /// </summary>
    [DebuggerDisplay("Constant {m_constant}")]
    public class Constant: IDistribution, IAllocator,ISampleBufferProvider,IDistributionRange
    {
        /// <summary>
        /// value
        /// </summary>
        private readonly double m_constant;

        /// <summary>
        /// Starts invalid. It must be set through Index before the Draw(IDispensation) callback
        /// from GetAllocationSkill is run, because that callback writes to this slot.
        /// </summary>
        private Int<Dispenser> m_index;

        protected List<ISampler> m_sample = new List<ISampler>();

        /// <summary>
        /// class constructor.
        /// </summary>
        /// <param name="constant">The constant to wrap.</param>
        public Constant(double constant)
        {
            m_constant = constant;
            m_index = Int<Dispenser>.Invalid;
        }

        #region IAllocator Members
        public double Draw() { return m_constant; }
        public double Draw(double niveau) { return m_constant; }
        public double DrawLocked() { return m_constant; }

        public Generator Generator
        {
            get
            {
                // There is no generator: the getter returns null and the setter throws, so code
                // that assigns generators to distributions must leave Constant out.
                return null;
            }
            set
            {
                throw new NotSupportedException();
            }
        }
        #endregion

        /// <summary>
        /// Each access builds a new instance, so two uses of Zero never share an Index or sampler
        /// buffers.
        /// </summary>
        public static Constant Zero { get { return new Constant(0); } }


        /// <summary>
        /// Writes the constant into the dispensation at m_index. It is used as the callback of the
        /// allocation skill.
        /// </summary>
        private void Draw(IDispensation rp)
        {
            rp[m_index] = m_constant;
        }

        #region IAllocator Members
        public AllocationType AllocationType
        {
            get
            {
                return AllocationType.Drawing | AllocationType.Constant
                    | AllocationType.InputUniform |
                    AllocationType.InputNormal
                    | AllocationType.OutputUniform |
                    AllocationType.OutputNormal
                    ;
            }
        }

        public AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            // A request with any DrawOrModify bit gets a skill that carries this Draw callback and
            // the constant. Any other request throws.
            if ((type & AllocationType.DrawOrModify)!=0)
            {
                return new AllocationSkill(AllocationType, Draw , m_constant);
            }

            throw new NotImplementedException("draw or modify must be specified");
        }

        public Int<Dispenser> Index { get { return m_index; } set { m_index = value; } }

        #endregion


        #region ISampleBufferProvider Members

        /// <summary>
        /// Searches linearly for a sampler whose competence has the same thread id. A new sampler
        /// gets its own Competence, which copies only the thread.
        /// </summary>
        public ISampler CreateBuffer(ICompetence cpt)
        {
            foreach (var s in m_sample)
            {
                if (s.Competence.thread == cpt.thread)
                {
                    return s;
                }
            }

            var competence = new Sim.Competence();
            competence.thread = cpt.thread;

            // The properties assignment runs after number's setter and replaces the flags that
            // setter set, so the sampler has exactly inuse and constant.
            var result = new SimpleSampler(competence) { number = m_constant, properties = SampleProperties.inuse | SampleProperties.constant };

            m_sample.Add(result);

            return result;
        }

        public SamplerStyle StyleOfSampler { get { return SamplerStyle.Constant| SamplerStyle.SimpleDouble; } }

        #endregion

        public override string ToString()
        {
            return string.Format("Constant = {0}", m_constant); 
        }


        #region IDistributionRange Members

        public double Minimum { get { return m_constant;} }
        public double Maximum { get { return m_constant; } }

        #endregion
    }

}
