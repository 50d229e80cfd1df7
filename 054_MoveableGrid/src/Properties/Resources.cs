using System.Drawing;

namespace MoveableGrid.Properties
{
    /// <summary>
    /// Stands in for the missing Resources.resx: the +/- expander images are drawn as plain 11x11 boxes.
    /// </summary>
    internal static class Resources
    {
        private static Bitmap s_plus, s_minus;
        internal static Bitmap plus { get { return s_plus ?? (s_plus = Box(true)); } }
        internal static Bitmap minus { get { return s_minus ?? (s_minus = Box(false)); } }

        private static Bitmap Box(bool vertical)
        {
            Bitmap b = new Bitmap(11, 11);
            using (Graphics g = Graphics.FromImage(b))
            {
                g.Clear(Color.White);
                g.DrawRectangle(Pens.Gray, 0, 0, 10, 10);
                g.DrawLine(Pens.Black, 2, 5, 8, 5);
                if (vertical) g.DrawLine(Pens.Black, 5, 2, 5, 8);
            }
            return b;
        }
    }
}
