/*
 * Estimates probabilities of boolean conditions over the loops, each class writing its true count
 * divided by a denominator into a Likeliness result. The classes differ in how aborted runs enter.
 * RegularConditionUnconditional counts them as failures, and RegularConditionConditional ignores
 * them. ConditionItemFalseAborted divides by the loop count, so aborts act as false.
 * ConditionItemFullBufferedTrueAborted starts every loop as true and keeps each loop's outcome in
 * a bit array.
 */
using System;

namespace Evdavik.DropZone.Shared
{
    [System.Diagnostics.DebuggerDisplay("Condition {ResultName}")]
    public abstract class RegularCondition : IValueTarget<bool>
    {
        /// <summary>
        /// Counts every pushed value and, in the unconditional subclass, every abort; it is the
        /// denominator of the probability.
        /// </summary>
        protected int m_total;
        private int m_true;

        #region overridden in derived classes
        public abstract void PushAborted();

        protected RegularCondition(IResultName name)
        {
            ResultName = name;
        }
        #endregion

        public void PushRegular(bool Comply)
        {
            m_total++;
            if (Comply)
                m_true++;
        }

        public IValueTarget<bool>[] Elements { get { return new IValueTarget<bool>[] { this }; } }

        public IResultName ResultName { get; }

        public void ProduceResult(ResultParam param)
        {
            Likeliness li = param.results.CreateLikeliness(ResultName);
            // Example: 30 complying values out of 40 counted pushes give 0.75.
            li.Probability = (double)m_true / m_total;
        }

        public TargetInvocation RequiredInvocation { get { return TargetInvocation.ByValue; } }

        public ILoopValue<bool> AsLoopValue
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        public void ExtraInvocation(TargetInvocation action)
        {
        }

        public long MemoryEstimation(bool actual, int loops)
        {
            // Only two int counters are kept, independent of the loop count.
            return 8;
        }
    }

    public class RegularConditionUnconditional : RegularCondition
    {
        public RegularConditionUnconditional(IResultName name) : base(name) { }
        public override void PushAborted()
        {
            // aborts count like non complies
            m_total++;
        }
    }

    public class RegularConditionConditional : RegularCondition
    {
        public RegularConditionConditional(IResultName name) : base(name) { }
        public override void PushAborted()
        {
            // aborts have no influence
        }
    }


    public class ConditionItemFalseAborted : IValueTarget<bool>
    {
        /// <summary>
        /// loops is the denominator, so it must match the number of loops actually run.
        /// </summary>
        public ConditionItemFalseAborted(IResultName name, int loops)
        {
            ResultName = name;
            m_loops = loops;
        }

        protected int m_trueCount;
        protected int m_loops;

        #region IValueTarget<bool> Members

        public virtual void PushRegular(bool Comply)
        {
            // False values are not counted anywhere; only the true count moves.
            if (Comply) m_trueCount++;
        }

        public IValueTarget<bool>[] Elements { get { return new IValueTarget<bool>[] { this }; } }

        public virtual void PushAborted()
        {
        }

        public IResultName ResultName { get; }
        public void ProduceResult(ResultParam param)
        {
            Likeliness li = param.results.CreateLikeliness(ResultName);
            // Aborts and false values lower the probability equally: 40 true out of 100 loops
            // gives 0.4.
            li.Probability = (double)m_trueCount / m_loops;
        }

        public TargetInvocation RequiredInvocation { get { return TargetInvocation.ByValue; } }

        public ILoopValue<bool> AsLoopValue
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        public void ExtraInvocation(TargetInvocation action)
        {
        }

        public long MemoryEstimation(bool actual, int loops)
        {
            return 8;
        }

        #endregion
    }

    public abstract class ConditionItemFullBuffered : ConditionItemFalseAborted
    {
        protected readonly System.Collections.BitArray m_data;
        protected int m_current;

        /// <param name="initial">initialer Wert des Puffers, wird überschrieben</param>
        protected ConditionItemFullBuffered(IResultName name, int loops, bool initial)
            : base(name, loops)
        {
            // One bit per loop, all preset to initial, so pushes only need to change bits that
            // differ from it.
            m_data = new System.Collections.BitArray(loops, initial);
            m_current = 0;
        }

        /// <summary>
        /// Reads the stored outcome of a loop; loops not yet reached still show the initial value.
        /// </summary>
        public virtual bool LoopValue(int loop)
        {
            return m_data[loop];
        }
    }
    public class ConditionItemFullBufferedTrueAborted : ConditionItemFullBuffered
    {
        public ConditionItemFullBufferedTrueAborted(IResultName name, int loops)
            : base(name, loops, true)
        {
            // Every loop starts counted as true and is taken back only when a false value arrives.
            m_trueCount = loops;
        }

        public override void PushRegular(bool Comply)
        {
            // Example: 5 loops with one false push give m_trueCount 4 and probability 0.8.
            // m_current advances on every push, so the bit index follows push order.
            if (!Comply)
            {
                m_data[m_current++] = false;
                m_trueCount--;
            }
            else
            {
                m_current++;
            }
        }

        /// <summary>
        /// Advancing the index without touching the preset bit leaves an aborted loop counted as
        /// true.
        /// </summary>
        public override void PushAborted()
        {
            // muss ja nix machen, da initial true gesetzt wird
            m_current++;
        }
    }
}
