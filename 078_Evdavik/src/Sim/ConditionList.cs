/*
 * Hands out condition buffers over the simulated periods this list holds, one per thread.
 */
using Evdavik.Properties;
using Evdavik.DropZone;

namespace Evdavik.Sim
{
  public sealed class ConditionList
  {
    private readonly PropertyProvider[][] m_simperiods;
    private readonly int m_thread;
    public ConditionList(int MaxPeriods, int MaxAlternatives, string[] conditions, int thread, PropertyProvider[][] simperiods)
    {
      m_thread = thread;
      m_simperiods = simperiods;
    }

    public IConditionValue this[string item, int period, int alternative]
    {
      get
      {
        // The arrays are indexed by alternative first, then period. Each access builds a new
        // buffer, so the accessor lookup is repeated every time.
        return new ConditionValueBufferS(m_simperiods[alternative][period], item, m_thread);
      }
    }
  }
}
