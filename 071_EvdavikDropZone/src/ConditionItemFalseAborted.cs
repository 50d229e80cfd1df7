/*
 * Turns a stream of per-loop booleans into a probability for a condition result.
 * ConditionItemFalseAborted counts only true pushes and divides by the fixed loop count given at
 * construction, so aborted or never-pushed loops weigh as false. ConditionItemFullBuffered adds a
 * BitArray with one bit per loop and a write position. ConditionItemFullBufferedTrueAborted starts
 * from all-true and clears a bit and lowers the count on each false, so aborted loops stay true.
 */
using System.Collections;
using System.Diagnostics;

namespace Evdavik.DropZone
{
    [DebuggerDisplay("Condition (unconditional, false if aborted) {ResultName}")]
    public class ConditionItemFalseAborted : IValueTarget<bool>, IResultItem
    {
        protected int m_trueCount;
        protected int m_loops;
		public ConditionItemFalseAborted(IResultName name, int loops) { ResultName = name; m_loops = loops; }

        # region IValueTarget<bool> Members

        public virtual void PushRegular(bool Comply)
        {
            if (Comply) m_trueCount++;
        }

        public IValueTarget<bool>[] Elements
        {
            get { return new[] { this }; }
        }

        ILoopValue<bool> IValueTarget<bool>.AsLoopValue
        {
            get { return null; } 
        }

        public virtual void PushAborted() { }
        #endregion

        # region IResultItem Members

        public IResultName ResultName { get; }

        public void ProduceResult(ResultParam param)
        {
            // Divides by m_loops rather than by the number of pushes; e.g. 250 true pushes with
            // loops = 1000 give 0.25.
            param.results.CreateLikeliness(ResultName).Probability = (double)m_trueCount / m_loops;
        }

        #endregion

        public TargetInvocation RequiredInvocation
        {
            get { return TargetInvocation.ByValue; }
        }

        public void ExtraInvocation(TargetInvocation action)
        {
        }
        public long MemoryEstimation(bool actual, int loops)
        {
            return 8;
        }

    }

    public abstract class ConditionItemFullBuffered : ConditionItemFalseAborted
    {
        protected readonly BitArray m_data;
        protected int m_current;

        protected ConditionItemFullBuffered(IResultName name, int loops, bool initial)
            : base(name, loops)
        {
            // Every bit starts at initial; m_current is the index of the next loop to be written.
            m_data = new BitArray(loops, initial);
            m_current = 0;
        }

        public virtual bool LoopValue(int loop)
        {
            return m_data[loop];
        }
    }

    public class ConditionItemFullBufferedTrueAborted : ConditionItemFullBuffered
    {

        /// <summary>
        /// All loops start counted as true, and PushRegular takes one away for each false. E.g.
        /// loops 4 with pushes true, false, aborted, true leave bits T,F,T,T and a probability of
        /// 3/4.
        /// </summary>
        public ConditionItemFullBufferedTrueAborted(IResultName name, int loops) : base(name, loops, true)
        {
            this.m_trueCount = loops;
        }

        public override void PushRegular(bool Comply)
        {
            if (!Comply)
            {
                m_data[m_current++] = false;
                this.m_trueCount--;
            }
            else m_current++;
        }
        /// <summary>
        /// Skips the loop's bit, leaving it true and still counted.
        /// </summary>
        public override void PushAborted()
        {
            m_current++;
        }
    }
}
