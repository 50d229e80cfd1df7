/*
 * Contracts for a per-thread, period-indexed set of polls and for creating a poll per competence.
 */
using Evdavik.Sim;

namespace Evdavik.Destiny
{
  public interface IPollSet
  {
    int PosPeriods { get; }
    int LowerBound { get; }
    int Thread { get; }
    IPoll this[int period] { get; }
  }
  public interface IPollProvider
  {
    IPoll CreatePoll(ICompetence cpt);
  }
}
