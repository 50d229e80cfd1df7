/*
 * Connects one IDistribution to an allocation slot. For the Drawing type, it returns a delegate
 * that writes a fresh draw into the dispensation entry at this allocator's Index.
 */
namespace Evdavik.Destiny {
    public class UniformAllocator: GenericAllocator {
        public UniformAllocator(IDistribution dist) : base(dist) {}

        private void DrawSample(IDispensation rp) {
            // Index is reached through a cast to IAllocator, so it may be an explicit interface
            // member.
            rp[((IAllocator)this).Index] = m_distribution.Draw();
        }

        private void ModifySampleInputUniform(IDispensation rp) {
            rp[((IAllocator)this).Index] = m_distribution.Draw(rp[((IAllocator)this).Index]);
        }

        #region IAllocator Members

        public virtual AllocationType AllocationType {
            get {
                return AllocationType.Drawing |
                    AllocationType.Modifying | AllocationType.InputUniform |
                    AllocationType.OutputUniform;
            }
        }

        public virtual AllocationFunction GetAllocationFunction(AllocationType type) {
            // Drawing is tested first, so any type with the Drawing bit gets DrawSample even if
            // Modifying is also set. HasFlag with the combined masks below needs both bits. Those
            // combinations yield null, and every other type throws.
            if (type.HasFlag(AllocationType.Drawing)) {
                return DrawSample;
            } else if (type.HasFlag(AllocationType.Modifying | AllocationType.InputUniform)) {
                return null;
            } else if (type.HasFlag(AllocationType.Modifying | AllocationType.OutputUniform)) {
                return null;
            }
            throw new System.NotSupportedException();
        }

        #endregion
    }
}
