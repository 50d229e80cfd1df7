/*
 * Keeps effects sorted by a key whose upper 16 bits hold the rank and whose lower bits hold a
 * counter. Iteration therefore runs by rank, then by insertion order.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Sim
{
  internal class EffectList : SortedList<uint, Effect>
  {
    private uint m_next;
    internal const uint NormalizerKey = 700u << 16;
    public void Add(Effect effect)
    {
      if (effect.Rank == 700)
      {
        if (ContainsKey(NormalizerKey))
        {
          if (effect is LockEffect)
          {
            // Pre-increment keeps extra rank-700 lock effects off the normalizer key. For example,
            // with m_next 0 this key is NormalizerKey|1.
            Add((uint)(effect.Rank << 16) | (++m_next), effect);
          }
          else
          {
            throw new InvalidOperationException("more than one normalizer");
          }
        }
        else
        {
          Add(NormalizerKey, effect);
        }
      }
      else
      {
        // For example, rank 5 with m_next 3 gives key 0x50003.
        Add((uint)(effect.Rank << 16) | (m_next++), effect);
      }
    }
  }
}
