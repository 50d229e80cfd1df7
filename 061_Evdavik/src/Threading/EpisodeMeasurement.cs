using System.Collections.Generic;

namespace Evdavik.Threading
{
    /// <summary>
    /// Collects timestamps, in DateTime ticks of 100 ns, so spans between any two triggers can be
    /// read later.
    /// </summary>
    public class EpisodeMeasurement
    {
        /// <summary>
        /// Creates a EpisodeMeasurement
        /// </summary>
        public EpisodeMeasurement()
        {
            Ticks = new List<long>();
        }
        private readonly List<long> Ticks;

        /// <summary>
        /// Triggers now for measurement, call TriggerCount to assure measurement number and
        /// SpanInMicroseconds or SpanInMilliseconds to extract Timigs
        /// </summary>
        public void TriggerNow()
        {
            Ticks.Add(System.DateTime.Now.Ticks);
        }
        /// <summary>
        /// Triggers at given System.DateTime.Now.Ticks time
        /// </summary>
        public void TriggerTo(long ticks)
        {
            Ticks.Add(ticks);
        }
        /// <summary>
        /// Deletes previous measurement
        /// </summary>
        public void Clear()
        {
            Ticks.Clear();
        }

        /// <summary>
        /// Get Number of triggered meassurements
        /// </summary>
        public int TriggerCount
        {
            get { return Ticks.Count; }
        }
        /// <summary>
        /// Gets value of measured period
        /// </summary>
        public double SpanInMicroseconds(int fromTrigger, int toTrigger)
        {
            // A missing trigger gives NaN rather than an exception. Negative indices are not
            // checked here.
            if (fromTrigger >= Ticks.Count || toTrigger >= Ticks.Count)
                return double.NaN;
            // A tick is 100 ns, so 10 ticks make 1 µs. For example, 25 ticks give 2.5 µs.
            return (Ticks[toTrigger] - Ticks[fromTrigger]) / 10.0;
        }
        /// <summary>
        /// Gets value of measured period
        /// </summary>
        public double SpanInMilliseconds(int fromTrigger, int toTrigger)
        {
            if (fromTrigger >= Ticks.Count || toTrigger >= Ticks.Count)
                return double.NaN;
            // 10,000 ticks make 1 ms. For example, 25,000 ticks give 2.5 ms.
            return (Ticks[toTrigger] - Ticks[fromTrigger]) / 10000.0;
        }

        /// <summary>
        /// Gets Microsondes that are between first and last measurement
        /// </summary>
        public double SpanTotalInMicroseconds
        {
            get
            {
                // With one trigger the span is 0. With none the index is -1, which is below Count,
                // so the list indexer throws.
                return SpanInMicroseconds(0, Ticks.Count - 1);
            }
        }
    }
}
