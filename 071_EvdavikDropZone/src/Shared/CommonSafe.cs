namespace Evdavik.DropZone.Shared
{
    /// <summary>
    /// Run counts of aborted and regular runs that the Mean results read.
    /// </summary>
    public class CommonCount
    {
        public int current { get; set; }

        public bool IsAborted { get; set; }
        public int CountAborted { get; protected set; }
        public int CountNonAborted { get; protected set; }
    }

    public class CommonJoin : CommonCount
    {
        /// <summary>
        /// The totals are summed into locals and then stored in the CountAborted and CountNonAborted
        /// of this object.
        /// </summary>
        public CommonJoin(CommonCount[] cc)
        {
            int aborted = 0;
            int nonaborted = 0;
            for (int i = 0; i < cc.Length; i++)
            {
                aborted += cc[i].CountAborted;
                nonaborted += cc[i].CountNonAborted;
            }
            CountAborted = aborted;
            CountNonAborted = nonaborted;
        }
    }
}
