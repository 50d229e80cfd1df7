/*
 * Produces a sample with mean 0 whose sigma is read from another slot of the same dispensation,
 * either by drawing a fresh standard normal value or by rescaling the stored one. The sigma slot
 * must already hold its value when this allocator runs.
 */
namespace Evdavik.Distribution;
using System;
using Destiny;

/// <summary>
/// Allocates a Draw from a normal distribution with mu = 0, but sigma being distributed by m_SigmaIndex.
/// </summary> 
public class MetaNormalAllocator : IAllocator
{
    /// <summary>
    /// Starts invalid; the slot this allocator writes must be assigned before any sample call.
    /// </summary>
    public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;
    protected readonly Int<Dispenser> m_SigmaIndex;
    public MetaNormalAllocator(Int<Dispenser> SigmaIndex)
    {
        m_normal = new StandardNormalDistribution();
        m_SigmaIndex = SigmaIndex;
    }
    protected readonly StandardNormalDistribution m_normal;
    public void DrawSample(IDispensation sample)
    {
        sample[Index] = ((NormalDistribution)m_normal).Draw() * sample[m_SigmaIndex];
    }
    /// <summary>
    /// Multiplies the random number already stored for Index in the current poll by the sigma value
    /// instead of drawing a new one.
    /// </summary>
    public void ModifySample(IDispensation sample)
    {
        ((IDoubleSampler)sample.CurrentPoll.RandomSample[Index]).number *= sample[m_SigmaIndex];
    }

    AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
    {
        // External requests throw; Sample is tested first, so a request with both flags gets
        // DrawSample and one with neither throws.
        if (type.HasFlag(AllocationType.External)) throw new NotSupportedException();
        if (type.HasFlag(AllocationType.Sample)) return new AllocationSkill(AllocationType.Sample, DrawSample);
        // Modifies an existing sample, so it reports itself as a SampleFromOldSample skill.
        if (type.HasFlag(AllocationType.SampleFromOldSample)) return new AllocationSkill(AllocationType.SampleFromOldSample, ModifySample);
        throw new InvalidOperationException();
    }
    public AllocationType AllocationType => AllocationType.Sample | AllocationType.SampleFromOldSample | AllocationType.ModificationAllowed | AllocationType.ThreadSafe;

}
