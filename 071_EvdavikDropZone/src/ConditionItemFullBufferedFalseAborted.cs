/*
 * Records each loop's outcome in a per-loop buffer. Complying loops are marked and counted as
 * true, while failed and aborted loops only advance the position.
 */
namespace Evdavik.DropZone
{
    public class ConditionItemFullBufferedFalseAborted : ConditionItemFullBuffered
    {
        public ConditionItemFullBufferedFalseAborted(IResultName name, int loops) : base(name, loops, false)
        {
        }

        public override void PushRegular(bool Comply)
        {
            if (Comply)
            {
                m_data[m_current++] = true;
                m_trueCount++;
            }
            else
            {
                m_current++;
            }
        }

        public override void PushAborted()
        {
            // Skips the slot without writing it, so an abort is handled exactly like a failed
            // loop.
            m_current++;
        }
    }
}
