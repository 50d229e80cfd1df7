/*
 * Turns per-loop booleans into a probability based on the runs actually pushed. RegularCondition
 * counts every regular push and its true ones, and divides at the end; each subclass decides only
 * how an aborted run counts. RegularConditionUnconditional adds an aborted run to the total as a
 * non-true run, while RegularConditionConditional ignores it. With 8 regular runs, 6 of them true,
 * and 2 aborted, the results are 6/10 = 0.6 and 6/8 = 0.75.
 */
using System.Diagnostics;

namespace Evdavik.DropZone
{
	[DebuggerDisplay("Condition {ResultName}")]
	public abstract class RegularCondition : IValueTarget<bool>, IResultItem
	{
		/// <summary>
		/// Protected so that subclasses can count aborted runs into the denominator.
		/// </summary>
		protected int m_total;
		private int m_true;
        protected RegularCondition(IResultName name) { ResultName = name; }

        #region IValueTarget<bool> Members
        public void PushRegular(bool Comply)
        {
            m_total++;
            if (Comply) m_true++;
        }

        public IValueTarget<bool>[] Elements
        {
            get { return new [] { this }; }
        }

        ILoopValue<bool> IValueTarget<bool>.AsLoopValue
        {
            get { return null; }
        }

        public abstract void PushAborted();
        #endregion

        #region IResultItem Members

        public IResultName ResultName { get; }

        public void ProduceResult(ResultParam param)
        {
            // With no runs counted, the probability is 0 instead of a division by zero.
            param.results.CreateLikeliness(ResultName).Probability = m_total == 0 ? 0 : (double)m_true / m_total;
        }

        #endregion

        public TargetInvocation RequiredInvocation
        {
            get
            {
                return TargetInvocation.ByValue;
            }
        }

        public void ExtraInvocation(TargetInvocation action)
        {
        }

        public long MemoryEstimation(bool actual, int loops)
        {
            return 8;
        }
    }

	[DebuggerDisplay("Condition (unconditional, false if aborted) {ResultName}")]
    public class RegularConditionUnconditional : RegularCondition
    {
        public RegularConditionUnconditional(IResultName name) : base(name) { }
        # region Overrides

        public override void PushAborted()
        {
            m_total++;
        }
		#endregion 
	}

	[DebuggerDisplay("Condition (conditional) {ResultName}")]
	public class RegularConditionConditional : RegularCondition
	{
        public RegularConditionConditional(IResultName name) : base(name) { }
        # region Overrides

        public override void PushAborted()
		{
            // no posibilität incorporate in comparison
        }
		#endregion 
	}
}
