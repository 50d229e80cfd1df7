/*
 * Combines two allocators by multiplying their values. The constructor reads only the dispenser
 * indexes of d1 and d2. The drawing function then writes the product of those two slots into this
 * allocator's own index. That index starts invalid, so it must be assigned through
 * IAllocator.Index before the function runs. Both source slots must already hold values in the
 * dispensation.
 */
using System;

namespace Evdavik.Destiny.Distributions
{
  /// <summary>
  /// multiplicatively combining two allocations.
  /// </summary>
  public class MultiplikativeAllocation : IAllocator
  {

    protected readonly Int<Dispenser> m_dist1,m_dist2;
    private Int<Dispenser> m_Index;
    #region ctor
    
    public MultiplikativeAllocation(IAllocator d1, IAllocator d2)
    {
      this.m_dist1 = d1.Index;
      this.m_dist2 = d2.Index;
      this.m_Index = Int<Dispenser>.Invalid;
    } 
    #endregion
    #region method

    private  void DrawSample(IDispensation rp)
    {
      // Example: source slots holding 2.0 and 1.5 store 3.0 at m_Index.
      rp[m_Index] = rp[m_dist1] * rp[m_dist2];
    } 

    #endregion
    #region IAllocator
    /// <summary>
    /// only supports <see cref="AllocationType.Drawing"/>
    /// </summary>
    AllocationType IAllocator.AllocationType =>  AllocationType.Drawing ;

    /// <summary>
    /// only supports <see cref="AllocationType.Drawing"/>
    /// </summary>
    /// <exception cref="InvalidOperationException"/>
    AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
    {
      // Any request carrying the Drawing bit passes, including one combined with other flags. Only
      // the plain Drawing skill is returned.
      if (!type.HasFlag(AllocationType.Drawing))
        throw new InvalidOperationException("this function only supports drawing");

      return new AllocationSkill(AllocationType.Drawing, new AllocationFunction(DrawSample));
    }

    Int<Dispenser> IAllocator.Index
    {
      get { return m_Index; }
      set { m_Index = value; }
    } 
    #endregion
  }
}
