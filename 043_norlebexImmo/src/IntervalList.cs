/*
 * Holds consecutive intervals whose lengths come from a supplied function, placed one after
 * another from TimeOffset. IntervalAt subtracts the offset and delegates to a nested iterator. The
 * iterator caches the last lookup (time, index, start, item) and scans forward or backward from
 * it, so nearby queries avoid rescanning. After items or lengths change, UpdateCache must be
 * called, since the cached start positions would otherwise be stale.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Immo
{
  public class IntervalList<T> : List<T> where T : class
  {
    private int Granularity;
    private readonly Func<T, int> len;
    private readonly int TimeOffset;

    private readonly IntervalIterator<T> Iterator;

    public IntervalList(Func<T, int> LengthFunction,
      int TimeCapacity, int TimeGranularity,
      int TimeOffset = 0)
    {
      Granularity = TimeGranularity;
      // Negative offsets are clamped to zero.
      this.TimeOffset = Math.Max(0, TimeOffset);
      len = LengthFunction;
      Iterator = new IntervalIterator<T>(this, LengthFunction);
    }

    public void Clear()
    {
      base.Clear();
    }

    public T Last
    {
      get
      {
        // On an empty list the index is -1, and the list indexer throws.
        return this[Count - 1];
      }
    }

    /// <summary>
    /// Drops the iterator's cached lookup, so the next query searches from index 0.
    /// </summary>
    public void UpdateCache(int endexclusive)
    {
      Iterator.Reset();
    }

    public T IntervalAt(int time)
    {
      // Example: with offset 10, time 15 becomes relative time 5.
      time -= TimeOffset;
      return Iterator.IntervalAt(time);
    }


    public void Dump()
    {
    }

    /// <summary>
    /// Exclusive end: with lengths 3 and 4 and offset 10, ende is 17.
    /// </summary>
    public int ende => this.Sum(x => len(x)) + TimeOffset;

    public class IntervalIterator<T> where T:class
    {

      readonly IntervalList<T> list;
      int m_lasttimerequested;
      T m_lastintervalfound;
      int m_lastintervalstart;
      private int m_lastintervalindex;
      private readonly Func<T, int> len;

      public IntervalIterator(IntervalList<T> list, Func<T, int> len)
      {
        this.list = list;
        this.len = len;
        Reset();
      }

      public void Reset()
      {
        // A value of -1 marks an empty cache.
        m_lasttimerequested = -1;
      }

      public T IntervalAt(int time)
      {
        if (m_lasttimerequested >= 0)
        {
          if (time == m_lasttimerequested)
            return m_lastintervalfound;

          if (time < m_lasttimerequested)
          {
            // The earlier time still falls in the cached interval if it is not before that
            // interval's start.
            if (time >= m_lastintervalstart)
            {
              m_lasttimerequested = time;
              return m_lastintervalfound;
            }
            else
            {
              int intervalstart = m_lastintervalstart;
              // Steps back through earlier items, subtracting each length to get its start. It
              // returns null if the time precedes the first item.
              for (int i = m_lastintervalindex - 1; i >= 0; i--)
              {
                intervalstart -= len(list[i]);
                if (time >= intervalstart)
                {
                  m_lasttimerequested = time;
                  m_lastintervalindex = i;
                  m_lastintervalstart = intervalstart;
                  m_lastintervalfound = list[i];
                  return m_lastintervalfound;
                }
              }
              return null;
            }
          }
          else // time > m_lasttimerequested
          {
            // This is the cached interval's exclusive end. Example: lengths 3, 4, 5, cache at
            // index 0 start 0, time 8: index 1 ends at 7, and index 2 (start 7) matches.
            int intervalstart = m_lastintervalstart + len(m_lastintervalfound);
            if (time < intervalstart)
            {
              m_lasttimerequested = time;
              return m_lastintervalfound;
            }
            for (int i = m_lastintervalindex + 1; i < list.Count; i++)
            {
              var thislength = (len(list[i]));
              if (time < intervalstart + thislength)
              {
                m_lasttimerequested = time;
                m_lastintervalindex = i;
                m_lastintervalstart = intervalstart;
                m_lastintervalfound = list[i];
                return m_lastintervalfound;
              }
              intervalstart += thislength;
            }
            // A time past the total length returns null and leaves the cache unchanged.
            return null;
          }
        }
        else
        {
          // suche von anfang
          int intervalstart = 0;
          // Example: lengths 3 and 4, time 3 skips index 0 (3 < 3 fails) and matches index 1 at
          // start 3. A negative time matches index 0.
          for (int i = 0; i < list.Count; i++)
          {
            var thislen = len(list[i]);
            if (time < intervalstart + thislen)
            {
              m_lasttimerequested = time;
              m_lastintervalindex = i;
              m_lastintervalstart = intervalstart;
              m_lastintervalfound = list[i];
              return m_lastintervalfound;
            }
            intervalstart += thislen;
          }
          return null;
        }
      }



    }

  }
}
