/*
 * Splits a graph node's area into a grid of equal cells, one per unit, and paints each cell with
 * its brush whenever the node raises PaintOnTop. The constructor chooses rows and columns from the
 * prime factorization of the unit count, subscribes to the event and allocates the brush array for
 * callers to fill. Painting reads that array row by row, and Dispose unsubscribes and drops the
 * node.
 */
using System;
using System.Drawing;
using Evdavik.Config;
using Evdavik.Graph;
using Evdavik.Ops;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    public class UnitPainter : IDisposable
    {
        private int rows;
        private int columns;
        private int units;
        private SizeF UnitSize;

        public readonly Brush[] brushes;

        public NodeObj node { get; private set; }

        public UnitPainter(NodeObj node, int units)
        {
            this.node = node;
            node.PaintOnTop += OnPaintOnTop;
            
            // A ratio above 1 means the node is wider than tall, so the longer grid side goes to
            // columns.
            float ratio = node.Size.Width / node.Size.Height;

            // Create a square arrangement if it is a square number. This is easy
            var summary = PrimeFactorization.FactoriseSummary(units);
            // A prime factor above 11 gives an awkward grid, so the count is raised to the next
            // multiple of 5: 13 becomes 15, and 65 becomes 70.
            if (summary.Keys.Max() > 11)
            {
                units += 5 - units % 5;
                summary = PrimeFactorization.FactoriseSummary(units);
            }

            // For a single prime power such as 8 = 2^3, the grid starts at 2×2, and the odd power
            // gives a wide node 2 rows by 4 columns.
            if (summary.Count == 1)
            {
                var power = summary.Values.First();
                var factor = summary.Keys.First();

                rows = 1;
                for (int i = 0; i < power / 2; i++)
                {
                    rows *= factor;
                }
                columns = rows;

                if (power % 2 == 1)
                {
                    if (ratio > 1)
                    {
                        columns *= factor;
                    }
                    else
                    {
                        rows *= factor;
                    }
                }
            }
            else
            {
                // Otherwise find an arrangement that is as close to the node's ratio
                // (We cannot create a pretty simple arrangement anyway...)
                int divisor = (int)Math.Sqrt(units);

                // This counts down from the floor of the square root to the nearest divisor: 12
                // gives 3, so a wide node gets 3 rows by 4 columns.
                while (units % divisor > 0)
                {
                    divisor--;
                }

                if (ratio > 1)
                {
                    columns = units / divisor;
                    rows = divisor;
                }
                else
                {
                    rows = units / divisor;
                    columns = divisor;
                }
            }

            UnitSize = new SizeF(node.Size.Width / columns, node.Size.Height / rows);
            this.units = units;

            // The array length can exceed the requested count after rounding, and cells left null
            // are not filled.
            brushes = new Brush[units];
        }

        protected void OnPaintOnTop(GraphObject node, DrawInfo di)
        {
            var rect = ((NodeObj)node).AbsoluteRectangle;

            var k = 0;

            // k steps in row-major order, so brushes[r * columns + c] fills row r, column c.
            for (int i = 0; i < rows; i++)
            {
                for (int j = 0; j< columns; j++)
                {
                    if (brushes[k] != null)
                        di.m_graphics.FillRectangle(brushes[k],
                            rect.Left + j * UnitSize.Width,
                            rect.Top + i * UnitSize.Height,
                            UnitSize.Width, UnitSize.Height);
                    k++;
                }
            }

            // The grid lines are drawn after the fills so they stay visible, and rows + 1 lines
            // include both borders.
            for (int i = 0; i <= rows; i++)
            {
                di.m_graphics.DrawLine(Pens.LightGray,
                    new PointF(rect.Left, rect.Top + i * UnitSize.Height),
                    new PointF(rect.Right, rect.Top + i * UnitSize.Height));
            }

            for (int j = 0; j <= columns; j++)
            {
                di.m_graphics.DrawLine(Pens.LightGray,
                    new PointF(rect.Left + j * UnitSize.Width, rect.Top),
                    new PointF(rect.Left + j * UnitSize.Width, rect.Bottom));
            }
        }

        public void Dispose()
        {
            // Clearing node makes later calls, including the one from the finalizer, skip the
            // unsubscribe.
            if (node != null)
            {
                node.PaintOnTop -= OnPaintOnTop;
                node = null;
            }   
        }

        ~UnitPainter()
        {
            Dispose();
        }
    }
}
