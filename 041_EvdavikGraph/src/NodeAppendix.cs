/*
 * Abstract base for items drawn and hit-tested around an anchor point: subclasses supply Size,
 * Draw and HitTest, while the base keeps a combinable select, highlight and strikeout state.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Graph;

namespace Evdavik.Graph
{
    public abstract class NodeAppendix
    {

        [Flags()]
        public enum state
        {
            none = 0,
            select = 1,
            highlight = 2,
            strikeout = 4
        }

        protected RectangleF Rectangle(PointF anchor)
        {
            // Centred horizontally on the anchor and starting at its Y: Size 10 x 4 at anchor (50,
            // 20) gives X 45, Y 20, 10 wide, 4 high.
            return new RectangleF(anchor.X - Size.Width / 2, anchor.Y, Size.Width, Size.Height);
        }

        public abstract void Draw(DrawInfo di, PointF anchor);
        public abstract bool HitTest(PointF anchor, PointF test);

        public abstract SizeF Size { get;  }
        protected state State { 
            get => m_state;
            set => m_state = value;
        }

        /// <summary>
        /// Sets the flag when bSet is true and clears it when false; clearing a flag that is not
        /// set leaves the state unchanged.
        /// </summary>
        protected void SetStateFlag(state Flag, bool bSet)
        {
            if ((m_state & Flag) != 0)
            {
                if (bSet == false)
                    m_state &= ~Flag;
                else
                    m_state |= Flag;
            }
            else
            {
                if (bSet == true)
                    m_state |= Flag;
            }
        }
        state m_state = state.none;

    }
}
