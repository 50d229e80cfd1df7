using System;
using System.Linq;

namespace norlebex.Immo
{
  /// <summary>
  /// Immutable interval given by start and length, with an exclusive end.
  /// </summary>
  public class Interval : IInterval
  {
    int m_start;
    int m_len;

    public Interval(int start, int len)
    {
      this.m_start = start;
      this.m_len = len;
    }

    public int start => m_start;
    public int len => m_len;
  }

  public static class AuxInterval
  {
    /// <summary>
    /// Exclusive End
    /// </summary>
    /// <param name="first"></param>
    /// <returns></returns>
    public static int End(this IInterval first)
    {
      // Example: start 2, len 3 gives end 5, so time 5 is already outside.
      return first.start + first.len;
    }

    /// <summary>
    /// Schneidet den Intervall mit einem anderen
    /// Exclusive End
    /// </summary>
    /// <param name="first"></param>
    /// <param name="second"></param>
    /// <returns>Neuer Intervall - wenn keine Überschneidung null</returns>
    public static IInterval Intersect(this IInterval first, IInterval second)
    {
      int sectionstart = Math.Max(first.start, second.start);
      int sectionend = Math.Min(first.End(), second.End());
      // Intervals that only touch, such as [2,5) and [5,9), do not overlap. For [2,5) and [4,9)
      // the result starts at 4 with length 1.
      if (sectionstart >= sectionend)
        return null; // Kein Überschneidungsbereich;
      else
        return new Interval(sectionstart, sectionend - sectionstart);

    }

  }

}
