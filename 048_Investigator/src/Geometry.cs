/*
 * Translates MSAGL drawing-graph settings and node labels into the geometry objects the layout
 * engine works on. ProcessGraphAttrs copies spacing, size limits and the layer direction, which it
 * expresses as a rotation of the layout plane. CreateNodeGeometry gives a drawing node a measured
 * boundary at a chosen centre. Create combines the first step with an empty geometry graph.
 */
using Microsoft.Msagl;
using Microsoft.Msagl.Drawing;
using Microsoft.Msagl.GraphViewerGdi;
using Microsoft.Msagl.Core.Geometry.Curves;
using System;
using System.Drawing;

namespace Investigator
{
    public static class Geometry
    {

        public static GeometryGraph Create(Graph graph)
        {



            var result = new GeometryGraph();
            ProcessGraphAttrs(graph, result);


            return result;
        }

        public static void ProcessGraphAttrs(Graph graph, GeometryGraph msaglGraph)
        {

            msaglGraph.LayoutAlgorithmSettings = graph.LayoutAlgorithmSettings;
            msaglGraph.Margins = graph.Attr.Margin;
            msaglGraph.NodeSeparation = graph.Attr.NodeSeparation;
            msaglGraph.LayerSeparation = graph.Attr.LayerSeparation;
            msaglGraph.AspectRatio = graph.Attr.AspectRatio;
            msaglGraph.MinNodeHeight = graph.Attr.MinNodeHeight;
            msaglGraph.MinNodeWidth = graph.Attr.MinNodeWidth;
            // A quarter turn swaps width and height, so LR and RL invert the aspect ratio (2
            // becomes 0.5); the inversion is skipped when the ratio is 0 to avoid dividing by
            // zero. The half turn for BT keeps the ratio. TB and None leave the transformation
            // untouched, and any other value throws.
            switch (graph.Attr.LayerDirection)
            {


                case LayerDirection.TB:
                case LayerDirection.None: break;
                case LayerDirection.LR:
                    msaglGraph.Transformation = PlaneTransformation.Rotation(Math.PI / 2);
                    if (msaglGraph.AspectRatio != 0) msaglGraph.AspectRatio = 1 / msaglGraph.AspectRatio;
                    break;

                case LayerDirection.RL:
                    msaglGraph.Transformation = PlaneTransformation.Rotation(-Math.PI / 2);
                    if (msaglGraph.AspectRatio != 0) msaglGraph.AspectRatio = 1 / msaglGraph.AspectRatio;
                    break;
                case LayerDirection.BT:
                    msaglGraph.Transformation = PlaneTransformation.Rotation(Math.PI);
                    break;
                default:
                    throw new InvalidOperationException();
            }
        }

        // creates node geometry based on the drawing node geometry, assigns it to the geometry graph and to the drawing node

        public static Microsoft.Msagl.Node CreateNodeGeometry(GeometryGraph graph, Microsoft.Msagl.Drawing.Node node, Microsoft.Msagl.Core.Geometry.Point center)
        {
            // Size starts from the measured label text plus the label margin on both sides: text
            // 40 by 12 with margin 3 gives 46 by 18. Without a label, both values stay 0 and are
            // then raised to the graph minimums.
            double width = 0, height = 0;
            if (node.Label != null)
                using (var font = new Font(node.Label.FontName, (float)node.Label.FontSize))
                    StringMeasure.MeasureWithFont(node.Label.Text, font, out width, out height);

            if (node.Label != null)
            {
                width += 2 * node.Attr.LabelMargin;
                height += 2 * node.Attr.LabelMargin;
                node.Label.Center = center;
                node.Label.Width = width;
                node.Label.Height = height;
            }
            if (width < graph.MinNodeWidth)
                width = graph.MinNodeWidth;
            if (height < graph.MinNodeHeight)
                height = graph.MinNodeHeight;

            node.Attr.GeometryNode = Microsoft.Msagl.Drawing.CreateLayoutGraph.CreateGeometryNode(graph, node, Connection.Connected);
            // The shape curve is built around the origin, and this pure translation moves it to
            // center.
            node.Attr.GeometryNode.BoundaryCurve = Microsoft.Msagl.Drawing.NodeBoundaryCurves.GetNodeBoundaryCurve(node, width, height).Transform(new PlaneTransformation(1, 0, center.X, 0, 1, center.Y));
            node.Attr.GeometryNode.Center = center;
            return node.Attr.GeometryNode;
        }



    }
}
