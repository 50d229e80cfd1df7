/*
 * Extends GraphCreator so that formula and description nodes show a laid-out document, and then
 * builds the layout itself. During CreateGraph, every node with a document gets custom geometry in
 * the shared m_gg. CloseGraph must follow CreateGraph: it adds plain geometry for the remaining
 * nodes, wires the edges, runs the layout and attaches m_gg to the graph.
 */
using Microsoft.Msagl;
using Microsoft.Msagl.Drawing;
using System.Collections.Generic;

namespace Investigator
{
    public class TestGraphCreator : GraphCreator
    {

        InvestigateControl m_ic;
        readonly GeometryGraph m_gg;

        public TestGraphCreator(Dictionary<string, IParameter> items, IEnumerable<IParameter> used, InvestigateControl ic) : base(items, used)
        {
            m_ic = ic;
            m_gg = new GeometryGraph();
        }

        protected override Microsoft.Msagl.Drawing.Node CreateNode(Graph graph, IParameter p)
        {
            var n = base.CreateNode(graph, p);


            // A mill that is IMath takes precedence. Otherwise an IDescription is taken from the
            // mill or, failing that, from the parameter itself. Nodes with neither, or whose
            // document is null, keep default geometry.
            if (m_ic.NodeToMill(n.Id) is IMath m1)
            {
                Evdavik.FlowLayoutDoc.FlowLayoutDocument doc = m_ic.MillToFlowLayout(m1);
                if (doc != null)
                {
                    // The document is laid out with the control's graphics before InitializeNode
                    // reads its size, and the graphics object is disposed once the node is
                    // initialized.
                    using (var gr = m_ic.CreateGraphics())
                    {
                        doc.Layout(new Evdavik.FlowLayoutDoc.FlowLayout(gr, 0, false));
                        FormulaOnNode.InitializeNode(n, doc, m_gg);
                    }
                }
            }
            else
            {
                IDescription m2 = m_ic.NodeToMill(n.Id) as IDescription;
                if (m2 == null)
                    m2 = p as IDescription;

                if (m2 != null)
                {
                    Evdavik.FlowLayoutDoc.FlowLayoutDocument doc = m_ic.MillToFlowLayout(m2);
                    if (doc != null)
                    {
                        using (var gr = m_ic.CreateGraphics())
                        {
                            doc.Layout(new Evdavik.FlowLayoutDoc.FlowLayout(gr, 0, false));
                            FormulaOnNode.InitializeNode(n, doc, m_gg);
                        }
                    }
                }
            }

            return n;
        }

        protected override void NodeAttributes(IParameter p, NodeAttr node)
        {
            base.NodeAttributes(p, node);

            if (p is Requirement)
            {
                // Input, Other and Output sources get yellow, light green and light blue fills;
                // other sources keep the default fill.
                switch ((p as Requirement).source)
                {
                    case ExpectedSource.Input:
                        node.FillColor = Microsoft.Msagl.Drawing.Color.Yellow;
                        break;
                    case ExpectedSource.Other:
                        node.FillColor = Microsoft.Msagl.Drawing.Color.LightGreen;
                        break;
                    case ExpectedSource.Output:
                        node.FillColor = Microsoft.Msagl.Drawing.Color.LightBlue;
                        break;
                }
            }
        }


        public void CloseGraph(Graph graph)
        {
            Geometry.ProcessGraphAttrs(graph, m_gg);

            
            foreach (var node in graph.NodeMap.Values)
            {
                // Custom nodes are already in m_gg; the rest get standard geometry at the origin,
                // which the layout later moves. Assigning Attr.GeometryNode here is what lets
                // FormulaOnNode.DrawNode find its centre.
                if (!m_gg.NodeMap.TryGetValue(node.Id, out Microsoft.Msagl.Node geometryNode))
                    geometryNode = Geometry.CreateNodeGeometry(m_gg, node, new Microsoft.Msagl.Core.Geometry.Point());

                if (geometryNode.BoundaryCurve == null)
                {
                    throw new System.InvalidOperationException("BoundaryCurve");
                }
                node.Attr.GeometryNode = geometryNode;
            }

            foreach (var edge in graph.Edges)
            {
                var e = new Microsoft.Msagl.Edge(m_gg.NodeMap[edge.Source], m_gg.NodeMap[edge.Target]);
                m_gg.AddEdge(e);

                edge.Attr.GeometryEdge = e;
            }


            m_gg.CalculateLayout();
            graph.GeometryGraph = m_gg;

        }

    }
}
