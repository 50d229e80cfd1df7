/*
 * Draws a laid-out FlowLayoutDocument inside an MSAGL graph node. InitializeNode sizes a
 * rounded-rectangle boundary from the document, registers a FormulaOnNode in the geometry graph
 * and hooks DrawNode as the node's renderer. DrawNode later converts the boundary to a GDI+ path
 * through FillTheGraphicsPath and AddSegmentToPath and paints the document inside it. The document
 * must already be laid out, since its Size is read at initialization.
 */
using Microsoft.Msagl.Drawing;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Investigator
{
    public class FormulaOnNode : Microsoft.Msagl.Node
    {
        readonly Evdavik.FlowLayoutDoc.FlowLayoutDocument doc;

        internal FormulaOnNode(string id, Microsoft.Msagl.Core.Geometry.Curves.ICurve curve, Evdavik.FlowLayoutDoc.FlowLayoutDocument doc)
            : base(id, curve)
        {
            this.doc = doc;
        }

        public static void InitializeNode( Node node, Evdavik.FlowLayoutDoc.FlowLayoutDocument doc, Microsoft.Msagl.GeometryGraph gg)
        {


            var rect = doc.Size;


            // Adds one unit of margin on each side: a 100 by 30 document gives a 102 by 32
            // boundary with corner radius 2, centred on the origin until layout moves it.
            var labelWidthPlusTwiceXMargin = rect.Width + 2;
            var labelHeightPlusTwiceYMargin = rect.Height + 2;


            Microsoft.Msagl.Core.Geometry.Curves.ICurve boundary = Microsoft.Msagl.Core.Geometry.Curves.CurveFactory.CreateRectangleWithRoundedCorners((float)labelWidthPlusTwiceXMargin, (float)labelHeightPlusTwiceYMargin, 2, 2, new Microsoft.Msagl.Core.Geometry.Point());

            var geometryNode = new FormulaOnNode(node.Id, boundary, doc);

            // Only the render delegate is set on the drawing node here. Its Attr.GeometryNode,
            // which DrawNode reads, is assigned later by TestGraphCreator.CloseGraph.
            node.DrawNodeDelegate = new Microsoft.Msagl.Drawing.DelegateToOverrideNodeRendering(geometryNode.DrawNode);
            gg.AddNode(geometryNode);
        }

        private bool DrawNode(Node node, object graphics)
        {
            Graphics gr = (Graphics)graphics;

            // m2 keeps the incoming transform so it can be restored at the end. The Transform
            // getter returns a copy, so changes to m take effect only when m is assigned back.
            using (var m = gr.Transform) { 
                using (var m2 = m.Clone()) { 


                var ycenter = (float) node.Attr.GeometryNode.Center.Y;

                    // Mirrors y about the node centre: with centre y 50, y 60 maps to 40 and 50
                    // stays put, so the node keeps its place while its content is drawn with y
                    // reversed. Multiply prepends by default, so the flip acts before the existing
                    // transform.
                    using (var mat = new Matrix(1, 0, 0, -1, 0, 2*ycenter))
                    {
                        m.Multiply(mat);
                    }
                    gr.Transform = m;




                var gnode = node.Attr.GeometryNode;
                using (
                   var path = FillTheGraphicsPath(gnode.BoundaryCurve))
                {
                    
                    gr.SetClip(path);
                        

                    gr.FillPath(Brushes.Yellow, path);

                    gr.DrawPath(Pens.Red, path);

                        var bbox = gnode.BoundingBox;
                        // Moves the origin to the boundary corner plus the one-unit margin added
                        // in InitializeNode.
                        gr.TranslateTransform((float) bbox.Left + 1, (float) bbox.Bottom + 1);
                        doc.Draw(gr);

                    // The outline is drawn again so the document cannot cover the border.
                    gr.DrawPath(Pens.Red, path);
                    gr.ResetClip();
                }

                    gr.Transform = m2;
                }
            }
            





            // Returning true tells the MSAGL viewer the node is fully drawn, so the viewer skips
            // its default rendering.
            return true;

        }

        internal static System.Drawing.Drawing2D.GraphicsPath FillTheGraphicsPath(Microsoft.Msagl.Core.Geometry.Curves.ICurve iCurve)
        {
            Microsoft.Msagl.Core.Geometry.Curves.Curve curve = iCurve as Microsoft.Msagl.Core.Geometry.Curves.Curve ?? (iCurve as Microsoft.Msagl.Core.Geometry.Curves.RoundedRect)?.Curve;

            System.Drawing.Drawing2D.GraphicsPath p = new System.Drawing.Drawing2D.GraphicsPath();
            foreach (Microsoft.Msagl.Core.Geometry.Curves.ICurve seg in curve.Segments)
            {
                AddSegmentToPath(seg, ref p);
            }
            return p;




        }

        /// <summary>
        /// Appends line segments, cubic Bezier segments and ellipse arcs; any other segment type
        /// adds nothing.
        /// </summary>
        internal static void AddSegmentToPath(Microsoft.Msagl.Core.Geometry.Curves.ICurve seg, ref System.Drawing.Drawing2D.GraphicsPath p)
        {

            Microsoft.Msagl.Core.Geometry.Curves.LineSegment line = seg as Microsoft.Msagl.Core.Geometry.Curves.LineSegment;
            if (line != null)
            {
                p.AddLine(PointF(line.Start), PointF(line.End));
            }
            else
            {
                Microsoft.Msagl.Core.Geometry.Curves.CubicBezierSegment bs = seg as Microsoft.Msagl.Core.Geometry.Curves.CubicBezierSegment;
                if (bs != null)
                {

                    p.AddBezier(PointF(bs.B(0)),
                        PointF(bs.B(1)),
                        PointF(bs.B(2)),
                        PointF(bs.B(3))
                        );
                }
                else
                {
                    Microsoft.Msagl.Core.Geometry.Curves.Ellipse ellipse = seg as Microsoft.Msagl.Core.Geometry.Curves.Ellipse;
                    if (ellipse != null)
                    {
                        // The bounding box comes from the centre and axis lengths. Angles are
                        // converted from radians, so ParStart 0 and ParEnd π/2 give a start of 0°
                        // and a sweep of 90°.
                        p.AddArc(
                            (float)(ellipse.Center.X - ellipse.AxisA.Length),
                            (float)(ellipse.Center.Y - ellipse.AxisB.Length),
                            (float)(2.0 * ellipse.AxisA.Length), (float)(2.0 * ellipse.AxisB.Length),
                            (float)(ellipse.ParStart * (180f / (float)Math.PI)),
                            (float)((ellipse.ParEnd - ellipse.ParStart) * (180f / (float)Math.PI))
                            );
                    }
                }
            }


        }

        internal static PointF PointF(Microsoft.Msagl.Core.Geometry.Point p) { return new PointF((float)p.X, (float)p.Y); }



    }
}
