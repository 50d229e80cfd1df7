/*
 * Adds drawing to a compound. CreatePainter sizes a painter by the current unit count, so it must
 * run after the units are filled. UpdatePainter then colours each unit by its contract phase in a
 * given month, using a six-entry brush table.
 */
using System.Drawing;
using System.Linq;
using Evdavik.Graph;

namespace norlebex.Immo.Simulation
{
    public class PaintedCompound : Compound
    {
        public UnitPainter painter { get; private set; }
        public readonly NodeObj root;
        public PaintedCompound(NodeObj root, string id, Building building)
            : base(id, building)
        {
            this.root = root;
        }
        public void CreatePainter() { painter = new UnitPainter(root, units.Count); }
        public void Dispose() { painter.Dispose(); }

        public void UpdatePainter(int month)
        {
            for (int i = 0, m = units.Count; i < m; i++)
                painter.brushes[i] = StateBrushes.Brush(units[i].State(month));
        }
    }
    public static class StateBrushes
    {
        /// <summary>
        /// Indexed by the phase's numeric value, so only values 0 to 5 have a brush.
        /// </summary>
        static readonly Brush[] brushes = new Brush[] { Brushes.LightGray, Brushes.Green, Brushes.LightGreen, Brushes.DarkGreen, Brushes.Red, Brushes.White };
        public static Brush Brush(cphase phase)
        {
            return brushes[(int)phase];
        }
    }
}
