/*
 * Turns chart data into drawable objects for a 3D plot. Each factory projects 3D points through
 * cTransform around the centre held in cMinMax3D and yields DrawObj items carrying a sort key.
 * PolygonFactory turns a point grid into filled quads and can add overlay lines that follow one
 * column index per row. ScatterFactory projects single points and shades them by height.
 * MembraneFactory turns polylines into half-transparent vertical strips running from the floor up
 * to a clamped height. A cMinMax3D is built first, through MinMax for the chart factories, and
 * then passed to CreateDrawObjects.
 */
using static Plot3D.Graph3D;
using Evdavik.Algebra;
// using Evdavik.Drawing;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Plot3D
{
    public class MembraneFactory
    {
        /// <summary>
        /// A strip is yielded for each pair of consecutive points that both lie inside the X/Y
        /// range; X0 marks where the current in-range run starts. Example: points 0, 1, 3 and 4 are
        /// inside and point 2 is outside. At i=1, X0 is 0, so (0,1) is yielded. At i=2, X0 becomes
        /// 3. At i=3 nothing is yielded. At i=4, X0 is 3, so (3,4) is yielded.
        /// </summary>
        internal IEnumerable<DrawObj> CreateDrawObjects(cTransform mi_Transform, cMinMax3D mi_MinMax)
        {
            foreach (var membrane in polygons)
            {
                int X0 = 0;
                for (int i = 0; i < membrane.polygon.Length; i++)
                {
                    var x = membrane.polygon[i].md_X;
                    var y = membrane.polygon[i].md_Y;

                    if (x >= mi_MinMax.md_MinX && x <= mi_MinMax.md_MaxX && y >= mi_MinMax.md_MinY && y <= mi_MinMax.md_MaxY)
                    {
                        if (X0 == i - 1)
                        {
                            yield return Finish(membrane.polygon[i - 1], membrane.polygon[i], mi_Transform, mi_MinMax, membrane.baseColor);
                            X0 = i;
                        }
                    }
                    else
                    {
                        X0 = i + 1;
                    }
                }
            }
        }

        private Membrane[] polygons;

        public MembraneFactory(Membrane[] polygons)
        {
            this.polygons = polygons;
        }

        /// <summary>
        /// A Z of exactly zero is taken as the centre height; any other Z is clamped into [MinZ,
        /// MaxZ]. The quad lists both floor points first and then the top points in reverse, so its
        /// outline does not cross itself. Every membrane gets the same sort key.
        /// </summary>
        private DrawObj Finish(cPoint3D org1, cPoint3D org2, cTransform mi_Transform, cMinMax3D mi_MinMax, Color color)
        {

            double Z1;
            if (org1.md_Z != 0)
            {
                Z1 = Math.Max(mi_MinMax.md_MinZ, Math.Min(mi_MinMax.md_MaxZ, org1.md_Z));
            }
            else
            {
                Z1 = mi_MinMax.mi_Center3D.md_Z;
            }
            double Z2;
            if (org2.md_Z != 0)
            {
                Z2 = Math.Max(mi_MinMax.md_MinZ, Math.Min(mi_MinMax.md_MaxZ, org2.md_Z));
            }
            else
            {
                Z2 = mi_MinMax.mi_Center3D.md_Z;
            }

            return new DrawMembrane(new cPoint2D[]
            {
                mi_Transform.Project(new cPoint3D(org1.md_X, org1.md_Y,  mi_MinMax.md_MinZ), mi_MinMax.mi_Center3D),
                mi_Transform.Project(new cPoint3D(org2.md_X, org2.md_Y,  mi_MinMax.md_MinZ), mi_MinMax.mi_Center3D),
                mi_Transform.Project(new cPoint3D(org2.md_X, org2.md_Y,  Z2), mi_MinMax.mi_Center3D),
                mi_Transform.Project(new cPoint3D(org1.md_X, org1.md_Y,  Z1), mi_MinMax.mi_Center3D)

            }, 99999.999, color);
        }
    }

    internal class DrawMembrane : DrawObj
    {
        protected readonly PointF[] mi_points;
        protected readonly Color m_color;

        public DrawMembrane(cPoint2D[] points,double d_Sort, Color color)
            : base(d_Sort, true)
        {
            mi_points = points.Select(x => x.Coord).ToArray();
            m_color = color;
        }

        public override void Draw(Graph3D graph, Graphics i_Graph)
        {
            // Alpha 128 makes the fill half transparent; the brush is created and disposed on each
            // draw.
            using (var brush = new SolidBrush(Color.FromArgb(128, m_color)))
                i_Graph.FillPolygon(brush, mi_points);
        }
    }

    public class Membrane
    {
        public cPoint3D[] polygon;
        public Color baseColor = Color.Green;
    }

    public class PolygonFactory : ChartFactoryBase
    {
        private readonly cPoint3D[,] mi_PolyArr;
        private readonly Pen mi_PolyLinePen;
        private readonly PolygonSurfaceLine[] m_extras;

        public PolygonFactory(cPoint3D[,] PolyArr, Pen PolyLinePen, PolygonSurfaceLine[] extras)
        {
            mi_PolyArr = PolyArr;
            mi_PolyLinePen = PolyLinePen;
            m_extras = extras ?? Array.Empty<PolygonSurfaceLine>();
        }

        /// <summary>
        /// Length of a 2D array counts every element, that is xCount times yCount.
        /// </summary>
        public override int TotalPoints => mi_PolyArr.Length;

        internal override cMinMax3D MinMax(Graph3D.eRaster raster)
        {
            return new cMinMax3D(mi_PolyArr, raster);
        }

        internal override IEnumerable<DrawObj> CreateDrawObjects(cTransform mi_Transform, cMinMax3D mi_MinMax)
        {
            int xCount = mi_PolyArr.GetLength(0);
            int yCount = mi_PolyArr.GetLength(1);
            int X = 0;

            // Holds the projected points of column X. The inner loop overwrites it in place with
            // column X+1, so each grid point is projected about once instead of four times.
            cPoint2D[] i_Points2D_A = new cPoint2D[yCount];
            for (int Y = 0; Y < yCount; Y++)
                i_Points2D_A[Y] = mi_Transform.Project(mi_PolyArr[X + 0, Y], mi_MinMax.mi_Center3D);

            var zRange = mi_MinMax.md_MaxZ - mi_MinMax.md_MinZ;
            var lastExtraLines=new cLine[m_extras.Length];
            for (; X < xCount - 1; X++)
            {
                cPoint2D i_Points2D_B_0 = mi_Transform.Project(mi_PolyArr[X + 1, 0], mi_MinMax.mi_Center3D);

                double Z1 = mi_PolyArr[X + 0, 0].md_Z + mi_PolyArr[X + 1, 0].md_Z;
                for (int Y = 0; Y < yCount - 1; Y++)
                {
                    double Z2 = Z1;
                    Z1 = mi_PolyArr[X + 0, Y + 1].md_Z + mi_PolyArr[X + 1, Y + 1].md_Z;
                    // Mean height of the four corners, scaled to 0..1. Example: MinZ 0, MaxZ 10
                    // and corners 2, 4, 6 and 8 give Z2 + Z1 = 20, then 20 / 4 = 5, so the factor
                    // is 0.5.
                    double d_FactorZ = (((Z2 + Z1) / 4.0) - mi_MinMax.md_MinZ) / zRange;

                    cPoint2D i_Points2D_B_1 = mi_Transform.Project(mi_PolyArr[X + 1, Y + 1], mi_MinMax.mi_Center3D);
                    var poly=new cPolygon(d_FactorZ,new[] { i_Points2D_A[Y], i_Points2D_A[Y + 1], i_Points2D_B_1, i_Points2D_B_0 });
                    // The sort key comes from the cell's far-corner grid indices, not from its
                    // coordinates.
                    var d_Sort = mi_Transform.ProjectXY(X + 1, Y + 1);
                    // отрисовка многоугольника 
                    if (mi_PolyLinePen != null)
                        yield return new DrawPolygonWithLine( poly, d_Sort, mi_PolyLinePen);
                    else
                        yield return new DrawPolygon(poly, d_Sort);

                    for (int i = 0; i < m_extras.Length; i++)
                    {
                        // extraLine[Y] names the column whose edge carries the line between rows Y
                        // and Y+1. It must therefore hold at least yCount - 1 entries.
                        if (m_extras[i].extraLine[Y ] == X)
                        {
                            var s=m_extras[i];
                            var last = lastExtraLines[i];
                            cLine newLine;
                            if (last == null || Y == 0 || s.extraLine[Y - 1] == X)
                            {
                                newLine= new cLine(eCoordLineOffset.XX, d_Sort, s.m_pen, 0) { CoordA = i_Points2D_A[Y + 0].Coord, CoordB = i_Points2D_A[Y + 1].Coord };

                            }
                            else
                            {
                                newLine =  new cLine(eCoordLineOffset.XX, d_Sort, s.m_pen, 0) {CoordA = i_Points2D_A[Y].Coord, CoordB = i_Points2D_A[Y + 1].Coord };
                            }

                            lastExtraLines[i] = newLine;
                            yield return new DrawLine(newLine);
                        }
                    }

                    // Only A[Y] is replaced here, because A[Y+1] is still the left edge of the
                    // next cell. The last entry is replaced after the loop.
                    i_Points2D_A[Y + 0] = i_Points2D_B_0;
                    i_Points2D_B_0 = i_Points2D_B_1;
                }
                i_Points2D_A[yCount - 1] = i_Points2D_B_0;
            }
        }


    }
    
    public class PolygonSurfaceLine
    {
        /// <summary>
        /// One column index per grid row, read by PolygonFactory. The constructor replaces the
        /// default pen with the pen it is given.
        /// </summary>
        public readonly int[] extraLine;
        public System.Drawing.Pen m_pen = new System.Drawing.Pen(System.Drawing.Color.Red, 4);

        public PolygonSurfaceLine(int[] points, Pen pen)
        {
            this.extraLine = points;
            this.m_pen = pen;
        }

        public void Draw()
        {
            

        }
    }

    public class ScatterFactory : ChartFactoryBase
    {
        private readonly cScatter[] mi_ScattrArr;

        public ScatterFactory(cScatter[] scattrArr)
        {
            mi_ScattrArr = scattrArr; 
        }

        public override int TotalPoints => mi_ScattrArr.Length;

        internal override cMinMax3D MinMax(Graph3D.eRaster raster)
        {
            return new cMinMax3D(mi_ScattrArr, raster); 
        }

        /// <summary>
        /// Stores each projected point on the scatter object itself. The height factor is set only
        /// when no brush is given, clamped to 0..1: with MinZ 0, MaxZ 10 and Z 12 the ratio is 1.2,
        /// which becomes 1. Combined scatters yield nothing until they have a previous point.
        /// </summary>
        internal override IEnumerable<DrawObj> CreateDrawObjects(cTransform mi_Transform, cMinMax3D mi_MinMax)
        {
            double ZRange = mi_MinMax.md_MaxZ - mi_MinMax.md_MinZ;
        
            foreach (var i_Scatter in mi_ScattrArr)
            {
                i_Scatter.SetPoint2D(mi_Transform.Project(i_Scatter.mi_Point3D, mi_MinMax.mi_Center3D));
                if (i_Scatter.mi_Brush == null)
                {
                    i_Scatter.md_FactorZ =
                       Math.Max(0.0, Math.Min(1.0, (i_Scatter.mi_Point3D.md_Z - mi_MinMax.md_MinZ) / ZRange));
                }

                var sortZ = mi_Transform.ProjectXY(
                    i_Scatter.mi_Point3D.md_X + 1,
                    i_Scatter.mi_Point3D.md_Y + 1);

                if (i_Scatter.mb_Combine)
                {
                    if (i_Scatter.mi_Previous != null)
                        yield return new DrawScatterCombined(i_Scatter, sortZ);
                }
                else
                {
                    yield return new DrawScatterSingle(i_Scatter, sortZ);
                }
            }
        }
    }
}
