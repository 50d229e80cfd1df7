/*
 * Returns the Master's current status when a Master is set, and otherwise the status read last,
 * which is the default SimStatus before any read.
 */
namespace Evdavik.Threading
{
    public class MasterReport : IEpisodeStatus
    {
        SimStatus lastStatus;

        public MasterReport()
        {
        }
        public MasterThread Master { get; set; }

      

        public SimStatus GetEpisodeStatus()
        {
            if (Master != null)
                lastStatus = Master.GetStatus();
            return lastStatus; 

        }
    }
}
