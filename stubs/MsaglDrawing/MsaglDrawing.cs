// Stand-in for the parts of MSAGL that are not served as packages: the drawing-graph layer
// (Microsoft.Msagl.Drawing: Graph, Node, Edge, NodeAttr, Color, ...), GraphViewerGdi.StringMeasure,
// and the pre-1.0 top-level geometry names Microsoft.Msagl.{GeometryGraph, Node, Edge}, written over
// the core layout of the AutomaticGraphLayout package. Only what 048_Investigator uses.
using System.Collections.Generic;
using Microsoft.Msagl.Core.Geometry;
using Microsoft.Msagl.Core.Geometry.Curves;
using Microsoft.Msagl.Core.Layout;
using Microsoft.Msagl.Layout.Layered;

namespace Microsoft.Msagl
{
    /// <summary>Geometry node known by id (old API).</summary>
    public class Node : Core.Layout.Node
    {
        public Node(string id, ICurve curve) : base(curve, id) { Id = id; }
        public string Id { get; }
    }

    public class Edge : Core.Layout.Edge
    {
        public Edge(Node source, Node target) : base(source, target) { }
    }

    /// <summary>Geometry graph with the layout settings on the graph itself (old API).</summary>
    public class GeometryGraph : Core.Layout.GeometryGraph
    {
        public Dictionary<string, Node> NodeMap { get; } = new Dictionary<string, Node>();
        public LayoutAlgorithmSettings LayoutAlgorithmSettings { get; set; }
        public double NodeSeparation { get; set; } = 10;
        public double LayerSeparation { get; set; } = 20;
        public double AspectRatio { get; set; }
        public double MinNodeHeight { get; set; } = 9;
        public double MinNodeWidth { get; set; } = 13.5;
        public PlaneTransformation Transformation { get; set; }

        public void AddNode(Node node) { Nodes.Add(node); NodeMap[node.Id] = node; }
        public void AddEdge(Edge edge) { Edges.Add(edge); }

        /// <summary>Layered (Sugiyama) layout with this graph's settings; nodes and edges get their positions and curves.</summary>
        public void CalculateLayout()
        {
            var s = LayoutAlgorithmSettings as SugiyamaLayoutSettings ?? new SugiyamaLayoutSettings();
            s.NodeSeparation = NodeSeparation;
            s.LayerSeparation = LayerSeparation;
            s.AspectRatio = AspectRatio;
            if (Transformation != null) s.Transformation = Transformation;
            Miscellaneous.LayoutHelpers.CalculateLayout(this, s, null);
        }
    }
}

namespace Microsoft.Msagl.Drawing
{
    public enum LayerDirection { None, TB, LR, BT, RL }
    public enum Connection { Connected, Disconnected }

    public struct Color
    {
        public byte A, R, G, B;
        public Color(byte r, byte g, byte b) { A = 255; R = r; G = g; B = b; }
        public static Color White => new Color(255, 255, 255);
        public static Color Black => new Color(0, 0, 0);
        public static Color Yellow => new Color(255, 255, 0);
        public static Color LightGreen => new Color(144, 238, 144);
        public static Color LightBlue => new Color(173, 216, 230);
    }

    /// <summary>Draws a node in place of the viewer; true means the node is fully drawn.</summary>
    public delegate bool DelegateToOverrideNodeRendering(Node node, object graphics);

    public class GraphAttr
    {
        public LayerDirection LayerDirection { get; set; } = LayerDirection.TB;
        public double Margin { get; set; } = 10;
        public double NodeSeparation { get; set; } = 10;
        public double LayerSeparation { get; set; } = 20;
        public double AspectRatio { get; set; }
        public double MinNodeHeight { get; set; } = 9;
        public double MinNodeWidth { get; set; } = 13.5;
    }

    public class NodeAttr
    {
        public Color FillColor { get; set; } = Color.White;
        public double LabelMargin { get; set; } = 1;
        public Msagl.Node GeometryNode { get; set; }
    }

    public class EdgeAttr
    {
        public Msagl.Edge GeometryEdge { get; set; }
    }

    public class Label
    {
        public string Text { get; set; }
        public string FontName { get; set; } = "Arial";
        public double FontSize { get; set; } = 10;
        public Point Center { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
    }

    public class Node
    {
        public Node(string id) { Id = id; Label = new Label { Text = id }; }
        public string Id { get; }
        public NodeAttr Attr { get; } = new NodeAttr();
        public Label Label { get; set; }
        public DelegateToOverrideNodeRendering DrawNodeDelegate { get; set; }
    }

    public class Edge
    {
        public Edge(string source, string target) { Source = source; Target = target; }
        public string Source { get; }
        public string Target { get; }
        public EdgeAttr Attr { get; } = new EdgeAttr();
    }

    /// <summary>Graph of drawing nodes and edges by id; GeometryGraph holds the laid-out geometry.</summary>
    public class Graph
    {
        readonly List<Edge> m_edges = new List<Edge>();
        public Graph(string id) { Id = id; }
        public Graph() : this(string.Empty) { }
        public string Id { get; }
        public GraphAttr Attr { get; } = new GraphAttr();
        public LayoutAlgorithmSettings LayoutAlgorithmSettings { get; set; }
        public Dictionary<string, Node> NodeMap { get; } = new Dictionary<string, Node>();
        public IEnumerable<Edge> Edges => m_edges;
        public Msagl.GeometryGraph GeometryGraph { get; set; }

        /// <summary>Returns the node with this id, creating it when missing.</summary>
        public Node AddNode(string id)
        {
            if (!NodeMap.TryGetValue(id, out var n)) NodeMap.Add(id, n = new Node(id));
            return n;
        }

        public Edge AddEdge(string source, string target)
        {
            AddNode(source);
            AddNode(target);
            var e = new Edge(source, target);
            m_edges.Add(e);
            return e;
        }
    }

    public static class CreateLayoutGraph
    {
        /// <summary>Creates the geometry node of a drawing node and adds it to the geometry graph.</summary>
        public static Msagl.Node CreateGeometryNode(Msagl.GeometryGraph graph, Node node, Connection connection)
        {
            var g = new Msagl.Node(node.Id, null);
            graph.AddNode(g);
            return g;
        }
    }

    public static class NodeBoundaryCurves
    {
        /// <summary>Box with rounded corners around the origin.</summary>
        public static ICurve GetNodeBoundaryCurve(Node node, double width, double height)
        {
            return CurveFactory.CreateRectangleWithRoundedCorners(width, height, 3, 3, new Point());
        }
    }
}

namespace Microsoft.Msagl.GraphViewerGdi
{
    public static class StringMeasure
    {
        public static void MeasureWithFont(string text, System.Drawing.Font font, out double width, out double height)
        {
            using (var bmp = new System.Drawing.Bitmap(1, 1))
            using (var g = System.Drawing.Graphics.FromImage(bmp))
            {
                var s = g.MeasureString(text ?? "", font);
                width = s.Width;
                height = s.Height;
            }
        }
    }
}
