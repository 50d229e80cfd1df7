/*
 * Turns three values already held in a sample (a minimum, a mode and a maximum) into a
 * triangular-shaped draw for the sample slot named by Index. For an initial allocation, DrawSample
 * takes a fresh standard uniform number and writes the result straight into the sample. For a
 * pre-sample allocation, ModifySample instead reshapes the number already present in the current
 * poll's random sample at Index. GetAllocationSkill picks which of the two is handed out, and
 * Index has to be assigned before either runs.
 */
using System;
using Evdavik.Destiny;
using Evdavik.Distribution;

namespace Evdavik.TimeSeries
{
    public class MetaDreieckAllocator : IAllocator
    {
        protected readonly Int<Dispenser> m_MinIndex;
        protected readonly Int<Dispenser> m_ModIndex;
        protected readonly Int<Dispenser> m_MaxIndex;
        protected readonly StandardUniformDistribution m_uniform;

        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;  //Simulationsvariable, die der AllocationFunction zugewiesen ist

        public MetaDreieckAllocator(Int<Dispenser> MinIndex, Int<Dispenser> ModIndex, Int<Dispenser> MaxIndex)
        {
            m_uniform = new StandardUniformDistribution();

            this.m_MinIndex = MinIndex;
            this.m_ModIndex = ModIndex;
            this.m_MaxIndex = MaxIndex;
        }

        public void DrawSample(IDispensation sample)
        {
            MetaTriangularDistribution.specification s;
            s.min = sample[m_MinIndex];
            s.mod = sample[m_ModIndex];
            s.max = sample[m_MaxIndex];
            sample[Index] = MetaTriangularDistribution.Draw(m_uniform.Draw(), s);
        }

        public void ModifySample(IDispensation sample)
        {
            MetaTriangularDistribution.specification s;
            s.min = sample[m_MinIndex];
            s.mod = sample[m_ModIndex];
            s.max = sample[m_MaxIndex];
            IDoubleSampler ds = (IDoubleSampler)(sample.CurrentPoll.RandomSample[Index]);
            ds.number = MetaTriangularDistribution.Draw(ds.number, s);
        }

        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            // Sequential is tested first, so any flag set containing it throws. A combined Initial
            // | PreSample request, as advertised by AllocationType, yields the Initial skill.
            if (type.HasFlag(AllocationType.Sequential))
                throw new NotSupportedException();
            else if (type.HasFlag(AllocationType.Initial))
                return new AllocationSkill(AllocationType.Initial, DrawSample);
            else if (type.HasFlag(AllocationType.PreSample))
                return new AllocationSkill(AllocationType.PreSample, ModifySample);
            else
                throw new InvalidOperationException();
        }

        public AllocationType AllocationType => AllocationType.Initial | AllocationType.PreSample;
    }
}
