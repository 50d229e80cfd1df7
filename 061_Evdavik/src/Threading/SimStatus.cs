/*
 * An IEpisodeStatus returns a SimStatus holding episode and loop counters and a cancel flag.
 */
namespace Evdavik.Threading {
    public interface IEpisodeStatus {
        SimStatus GetEpisodeStatus();
    }
    public struct SimStatus {
        public int Episode, CurrentLoopInEpisode, TotalLoopsInEpisode;
        public int TotalLoops;
        public bool Canceled;
    }
}
