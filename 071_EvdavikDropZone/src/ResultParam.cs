/*
 * Bundles what one thread's result computation needs: the result factory, a BufVector buffer and
 * the Problems object, all readonly after construction.
 */
namespace Evdavik.DropZone
{
    public class ResultParam
    {
        public readonly IResultFactory results;

        public readonly BufVector vector;

        readonly int thread;

        public readonly Problems problems;

        public ResultParam(int thread, IResultFactory factory, BufVector buf, Problems problems)
        {
            results = factory;
            vector = buf;
            this.problems = problems;
            this.thread = thread;
        }

        /// <summary>
        /// Allocates a new BufVector sized by loops instead of using one supplied by the caller.
        /// </summary>
        public ResultParam(int thread, IResultFactory factory, int loops, Problems problems)
        {
            results = factory;
            vector = new BufVector(loops);
            this.problems = problems;
            this.thread = thread;
        }
    }
}
