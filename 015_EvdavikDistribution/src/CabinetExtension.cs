using Evdavik.Destiny;
using System.Windows.Forms;

namespace Evdavik.Distribution
{
    /// <summary>Utility methods</summary>
    public static class CabinetExtension
    {
        /// <summary>
        /// Checks whether a cabinet is empty
        /// </summary>
        /// <param name="c">cabinet</param>
        /// <returns>true if cabinet has no values or only constant 0</returns>
        public static bool IsNullOrEmpty(this Cabinet c)
        {
            // A missing cabinet counts as empty, so callers need no separate null test.
            if (c == null) return true;
            // A fixed value of exactly 0 is treated like no value at all.
            if (c.IsFix && c.FixedValue == 0) return true;
            return false;
        }
    }
}
