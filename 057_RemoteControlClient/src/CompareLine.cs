/*
 * Holds one row of a left/right comparison of mw and mwabw values, with flags telling whether the
 * row exists on one side only.
 */
using System;

namespace RemoteControlClient
{
    public class CompareLine
    {
        public string Position;
        public int Alternative;
        public int Period;
        public CompareData Left;
        public CompareData Right;
        public CompareResult Flags;
        public string Message;

        /// <summary>
        /// Returns 2 when either side-only flag is set; otherwise 0 when SimulationControl.IsEqual
        /// judges both mw values equal, and 1 when it does not.
        /// </summary>
        public int Icon
        {
            get
            {
                if ((this.Flags & (CompareResult.LeftOnly | CompareResult.RightOnly)) == 0)
                {
                    if (SimulationControl.IsEqual(this.Left.mw, this.Right.mw))
                        return 0;
                    return 1;
                }
                return 2;
            }
        }
    }
    public struct CompareData
    {
        public double mw, mwabw;
    }
    [Flags]
    public enum CompareResult
    {
        unknown=0, LeftOnly = 1, RightOnly = 2, Equal = 4, Different = 8
    }
}
