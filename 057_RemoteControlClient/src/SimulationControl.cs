/*
 * Pairs up two simulation results by result name and lists them side by side: Compare keys each
 * side's results by Name and takes the union of the names. It marks names found on one side only,
 * and compares the means with IsEqual only when a name is on both sides. Show turns each compared
 * line into a list row.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace RemoteControlClient
{
    /// <summary>
    /// Compares a saved simulation result (left) with one just simulated (right), one row per
    /// result name.
    /// </summary>
    public class SimulationControl : UserControl
    {
        public readonly ListView list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };

        public SimulationControl()
        {
            list.Columns.Add("Position", 200);
            list.Columns.Add("Left", 100);
            list.Columns.Add("Right", 100);
            list.Columns.Add("", 60);
            Controls.Add(list);
        }

        /// <summary>Means agree to 1e-9 relative (NaN equals NaN).</summary>
        public static bool IsEqual(double a, double b)
        {
            // A NaN on either side matches only a NaN on the other, because any comparison with
            // NaN, itself included, is false.
            if (double.IsNaN(a) || double.IsNaN(b)) return double.IsNaN(a) && double.IsNaN(b);
            // The exact test catches equal infinities and two zeros, where the relative bound
            // would be NaN or 0. For example, 1e6 against 1e6+0.0005 differs by 5e-4, which is
            // under the bound 1e-3, so the two count as equal.
            return a == b || Math.Abs(a - b) <= 1e-9 * Math.Max(Math.Abs(a), Math.Abs(b));
        }

        public static CompareLine[] Compare(Evdavik.Sim.Findings left, Evdavik.Sim.Findings right)
        {
            // ToDictionary throws if one side holds the same name twice; a null side counts as
            // empty.
            var l = (left?.results ?? new Evdavik.Sim.Result[0]).ToDictionary(r => r.Name);
            var r2 = (right?.results ?? new Evdavik.Sim.Result[0]).ToDictionary(r => r.Name);
            return l.Keys.Union(r2.Keys).Select(name =>
            {
                var line = new CompareLine { Position = name.Name, Period = name.Period, Alternative = name.Alternative };
                if (l.TryGetValue(name, out var a)) line.Left = new CompareData { mw = a.mw, mwabw = a.mabw }; else line.Flags |= CompareResult.RightOnly;
                if (r2.TryGetValue(name, out var b)) line.Right = new CompareData { mw = b.mw, mwabw = b.mabw }; else line.Flags |= CompareResult.LeftOnly;
                if (line.Flags == CompareResult.unknown) line.Flags = IsEqual(line.Left.mw, line.Right.mw) ? CompareResult.Equal : CompareResult.Different;
                return line;
            }).ToArray();
        }

        public void Show(Evdavik.Sim.Findings left, Evdavik.Sim.Findings right)
        {
            list.Items.Clear();
            foreach (var c in Compare(left, right))
                list.Items.Add(new ListViewItem(new[] { c.Position, c.Left.mw.ToString("G6"), c.Right.mw.ToString("G6"), c.Icon == 0 ? "=" : c.Icon == 1 ? "<>" : "-" }) { Tag = c });
        }
    }
}
