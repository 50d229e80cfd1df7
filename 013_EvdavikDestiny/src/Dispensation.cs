/*
 * Declares the contracts allocators use to read and write per-dispenser doubles, either directly
 * or for a given period, and to get IPoll views. Each IPoll's RandomSample exposes one sampler per
 * dispenser index.
 */
using System;

namespace Evdavik.Destiny
{
  #region IDispensation
  public interface IDispensation
  {
    int Period { get; }
    int Thread { get; }
    int PosPeriods { get; }
    int NegPeriods { get; }
    double this[Int<Dispenser> Index] { get; set; }
    double this[int period, Int<Dispenser> Index] { get; set; }

    IPoll Poll(int period);
    IPoll CurrentPoll { get; }
  }

  public interface IPoll
  {
    double this[Int<Dispenser> index] { get; }
    ISample RandomSample { get; }
  }

  #region IDispensationSource

  public interface IDispensationBuffer
  {
    System.Collections.Generic.IList<IPoll> PeriodicPolls { get; set; }
    int NegPeriods { get; set; }
  }


  #endregion IDispensationSource

  #endregion IDispensation
}
