using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Evdavik.FlowLayoutDoc;
using Microsoft.Msagl.Drawing;

namespace Investigator
{
    /// <summary>
    /// Shows the calculation graph of a DynamicInput: one node per requirement, edges along the
    /// dependencies; the node of a value that a mill computes shows the mill's formula.
    /// </summary>
    public class InvestigateControl : Control
    {
        readonly Dictionary<string, IMill> m_mills = new Dictionary<string, IMill>(StringComparer.InvariantCultureIgnoreCase);
        Supplys m_supplies = new Supplys();

        public Graph Graph { get; set; }
        DynamicInput m_di;
        /// <summary>The mills to show (086 InvestigateNode adds its root here); the graph is built from them when first painted.</summary>
        public DynamicInput di => m_di ?? (m_di = new DynamicInput());
        /// <summary>The viewer part (086 clears its Graph before filling di).</summary>
        public InvestigateControl gViewer => this;
        /// <summary>Shows only what this value depends on; null shows everything.</summary>
        public string RootObject { get; set; }

        public InvestigateControl()
        {
            DoubleBuffered = true;
            BackColor = System.Drawing.Color.White;
        }

        /// <summary>Builds and lays out the graph of the mills and requirements of input.</summary>
        public void SetInput(DynamicInput input)
        {
            m_supplies = input.supplies;
            m_mills.Clear();
            foreach (var m in input.Mills())
                foreach (var o in m.GetWorkflow(m_supplies).Outputs)
                    m_mills[o.name] = m;
            var used = input.Requirements().ToList();
            var items = new Dictionary<string, IParameter>(StringComparer.InvariantCultureIgnoreCase);
            foreach (var r in used) items[r.name] = r;
            var creator = new TestGraphCreator(items, used, this) { rootobject = RootObject, ShowAll = RootObject == null };
            var graph = creator.CreateGraph();
            creator.CloseGraph(graph);
            Graph = graph;
            Invalidate();
        }

        /// <summary>The mill that computes the value of this node, or null.</summary>
        public object NodeToMill(string nodeId)
        {
            m_mills.TryGetValue(nodeId, out IMill m);
            return m;
        }

        public FlowLayoutDocument MillToFlowLayout(IMath m)
        {
            // the symbolic short form (084's mills answer Symbolic|Short or math, none html)
            return new XmlDocFlowParser().Parse(m.Formula(DescriptionType.Symbolic | DescriptionType.Short | DescriptionType.math, new NamedMathParameters(), m_supplies));
        }

        public FlowLayoutDocument MillToFlowLayout(IDescription d)
        {
            return new XmlDocFlowParser().Parse(StaticMill.Description(d, DescriptionType.htmlinner));
        }

        /// <summary>Draws the laid-out graph fitted into the control (MSAGL's y axis points up).</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if ((Graph == null || Graph.NodeMap.Count == 0) && m_di != null && m_di.Mills().Any()) SetInput(m_di);
            base.OnPaint(e);
            var gg = Graph?.GeometryGraph;
            if (gg == null || gg.Width <= 0 || gg.Height <= 0) return;
            var g = e.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            float s = (float)Math.Min(ClientSize.Width / gg.Width, ClientSize.Height / gg.Height);
            g.Transform = new Matrix(s, 0, 0, -s, (float)(-gg.Left * s), (float)(gg.Top * s));
            foreach (var edge in Graph.Edges)
            {
                var curve = edge.Attr.GeometryEdge?.Curve;
                if (curve == null) continue;
                var path = new GraphicsPath();
                if (curve is Microsoft.Msagl.Core.Geometry.Curves.Curve c)
                    foreach (var seg in c.Segments) FormulaOnNode.AddSegmentToPath(seg, ref path);
                else
                    FormulaOnNode.AddSegmentToPath(curve, ref path);
                g.DrawPath(Pens.Black, path);
                path.Dispose();
            }
            foreach (var node in Graph.NodeMap.Values)
            {
                if (node.DrawNodeDelegate != null && node.DrawNodeDelegate(node, g)) continue;
                var gn = node.Attr.GeometryNode;
                var fc = node.Attr.FillColor;
                using (var path = FormulaOnNode.FillTheGraphicsPath(gn.BoundaryCurve))
                using (var fill = new SolidBrush(System.Drawing.Color.FromArgb(fc.A, fc.R, fc.G, fc.B)))
                {
                    g.FillPath(fill, path);
                    g.DrawPath(Pens.Black, path);
                }
                var state = g.Save();
                // Text is drawn upright around the node centre.
                g.MultiplyTransform(new Matrix(1, 0, 0, -1, 0, 2 * (float)gn.Center.Y));
                using (var font = new Font(node.Label.FontName, (float)node.Label.FontSize))
                using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                    g.DrawString(node.Label.Text, font, Brushes.Black, (float)gn.Center.X, (float)gn.Center.Y, sf);
                g.Restore(state);
            }
        }
    }
}
