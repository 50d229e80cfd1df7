namespace Evdavik.DropZone.Shared
{
    /// <summary>
    /// True Aborted Condition
    /// </summary>
    public class ConditionItemTrueAborted : ConditionItemFalseAborted
    {
        #region new(IResultName, int)

        public ConditionItemTrueAborted(IResultName name, int loops)
            : base(name, loops)
        {
        }

        #endregion new(IResultName, int)

        /// <summary>
        /// Add item with comply true
        /// </summary>
        public override void PushAborted()
        {
            // Overrides the base handling so an aborted run raises the true count.
            m_trueCount++;
        }
    }



    #region full-buffered

    public class ConditionItemFullBufferedFalseAborted : ConditionItemFullBuffered
    {
        #region new(IResultName, int)

        public ConditionItemFullBufferedFalseAborted(IResultName name, int loops)
            : base(name, loops, false)
        {
        }

        #endregion new(IResultName, int)

        /// <summary>
        /// Add item with comply value
        /// </summary>
        /// <param name="Comply">true-comply - false-not comply</param>
        public override void PushRegular(bool Comply)
        {
            if (Comply)
            {
                m_data[m_current++] = true;
                m_trueCount++;
            }
            else
            {
                // A non-complying run only advances the position; its slot is not written.
                m_current++;
            }
        }

        /// <summary>
        /// Add item with comply false
        /// </summary>
        public override void PushAborted()
        {
            // An aborted run takes a slot but leaves it and the true count unchanged, so it counts
            // as not met.
            m_current++;
        }
    }


    #endregion full-buffered
}
