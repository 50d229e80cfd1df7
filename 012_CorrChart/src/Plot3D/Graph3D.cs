/*
 * Draws a 3D chart into a Windows Forms control in painter's order. A ChartFactoryBase (surface
 * polygons or scatter points) supplies the data extent and the draw objects, and an optional
 * MembraneFactory adds more. Render sorts all of them by md_Sort before drawing. On each render a
 * cMinMax3D of the data and a cTransform are built from the current rotation, elevation and
 * distance. cTransform.Project centres, scales to a unit box, rotates and projects points in
 * perspective. The view fields are set by the assigned track bars, and every setter of data or
 * view invalidates the control, so the next paint redraws from scratch.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace Plot3D
{
    /// <summary>
    /// 3D plot control: draws a surface (SetSurfacePoints), translucent membranes (SetMembranes)
    /// or scatter points into a box with labelled axes. The view is turned with three track bars
    /// (rotation around Z, elevation, inclination = distance of the camera); painter's order by
    /// the objects' sort values (far first).
    /// </summary>
    public partial class Graph3D : UserControl
    {
        public enum eCoord { X, Y, Z }
        public enum eRaster { Off, MainAxes, Raster, Labels }
        public enum eNormalize { MaintainXYZ, MaintainXY, Separate }
        public enum eCoordLineOffset { XX, YY, ZZ }

        public class AxisIntervalParam
        {
            public eCoord Axis;
            public double Interval;
        }
        public delegate void FormatAxisIntervalHandler(AxisIntervalParam param);
        /// <summary>Returns the label of an axis value, null for the default.</summary>
        public delegate string AxisLabelHandler(double d_Label, eCoord axis);
        public event FormatAxisIntervalHandler FormatAxisInterval;
        public event AxisLabelHandler AxisLabel;

        /// <summary>
        /// Null until SetSurfacePoints or SetScatterPoints receives non-empty data; while null,
        /// Render draws only the background.
        /// </summary>
        ChartFactoryBase m_factory;
        MembraneFactory m_membranes;
        /// <summary>
        /// Remembered from the last Set...Points call; cTransform reads it to decide which axes
        /// share one scale.
        /// </summary>
        eNormalize m_normalize = eNormalize.Separate;
        /// <summary>
        /// Indexed by (int)eCoord in the order X, Y, Z. Used as the numeric format in Labels
        /// whenever the AxisLabel handler returns null or is absent.
        /// </summary>
        readonly string[] m_formats = { "G4", "G4", "G4" };
        readonly string[] m_legends = new string[3];
        /// <summary>
        /// Rotation and elevation are in degrees, and distance is in unit-box lengths; cTransform
        /// clamps the distance to at least 2. These values also become the track bars' starting
        /// positions.
        /// </summary>
        double m_rotation = 230, m_elevation = 30, m_distance = 5;
        TrackBar m_trackInclination, m_trackElevation, m_trackRotation;

        public Graph3D()
        {
            // Double buffering with all painting in WM_PAINT avoids flicker. ResizeRedraw repaints
            // on every resize, because the projection scale depends on the client size.
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
            BackColor = Color.White;
        }

        /// <summary>
        /// Off draws no axes, and MainAxes draws only the three axes from the minimum corner.
        /// Raster adds two far floor edges. Labels draws what Raster draws and also writes the tick
        /// labels and legends over the objects.
        /// </summary>
        public eRaster Raster { get; set; } = eRaster.Labels;
        public ColorSchemeTools ColorScheme { get; set; } = new ColorSchemeTools(ColorSchema.GetSchema(ColorSchema.eSchema.Rainbow2), 3);
        public IFormatProvider FormatProvider { get; set; }
        /// <summary>Outline of the surface polygons (default a light black); Transparent or Empty draws none.</summary>
        public Color PolygonLineColor { get; set; } = Color.FromArgb(64, Color.Black);
        /// <summary>
        /// Each legend setter repaints; a null or empty legend hides that axis's caption.
        /// </summary>
        public string AxisX_Legend { get => m_legends[0]; set { m_legends[0] = value; Invalidate(); } }
        public string AxisY_Legend { get => m_legends[1]; set { m_legends[1] = value; Invalidate(); } }
        public string AxisZ_Legend { get => m_legends[2]; set { m_legends[2] = value; Invalidate(); } }

        /// <summary>
        /// Unlike the legend setters, this does not invalidate, so the new format shows at the next
        /// repaint.
        /// </summary>
        public void SetAxisLabelFormat(eCoord axis, string format) => m_formats[(int)axis] = format;

        /// <summary>The track bars turn the view: inclination = camera distance, elevation 0..90 degrees, rotation 0..360 degrees.</summary>
        public void AssignTrackBars(TrackBar inclination, TrackBar elevation, TrackBar rotation)
        {
            // Each bar writes its value into the matching field and repaints. A null bar is
            // skipped, and its field keeps its current value.
            m_trackInclination = Init(inclination, 2, 20, (int)m_distance, t => m_distance = t.Value);
            m_trackElevation = Init(elevation, 0, 90, (int)m_elevation, t => m_elevation = t.Value);
            m_trackRotation = Init(rotation, 0, 360, (int)m_rotation, t => m_rotation = t.Value);
        }

        TrackBar Init(TrackBar t, int min, int max, int value, Action<TrackBar> set)
        {
            if (t == null) return null;
            // Value is set before the handler is attached, so this initial assignment neither
            // calls set nor invalidates. Value must lie within min..max, or TrackBar throws
            // ArgumentOutOfRangeException.
            t.Minimum = min; t.Maximum = max; t.Value = value;
            t.ValueChanged += (s, e) => { set(t); Invalidate(); };
            return t;
        }

        public void SetSurfacePoints(cPoint3D[,] points, eNormalize normalize, PolygonSurfaceLine[] extras)
        {
            m_normalize = normalize;
            // A transparent or empty colour gives a null pen, and that null is passed to the
            // factory in place of an outline pen.
            Pen pen = PolygonLineColor.IsEmpty || PolygonLineColor.A == 0 ? null : new Pen(PolygonLineColor);
            // Null extras are filtered out. A null or empty grid clears the chart, so Render then
            // shows only the background.
            m_factory = points == null || points.Length == 0 ? null : new PolygonFactory(points, pen, extras?.Where(x => x != null).ToArray());
            Invalidate();
        }

        public void SetScatterPoints(cScatter[] points, eNormalize normalize)
        {
            m_normalize = normalize;
            // As with surfaces, null or empty input clears the chart instead of throwing.
            m_factory = points == null || points.Length == 0 ? null : new ScatterFactory(points);
            Invalidate();
        }

        public void SetMembranes(Membrane[] membranes)
        {
            // Membranes only add to a factory's chart: Render returns before reaching them while
            // m_factory is null.
            m_membranes = membranes == null ? null : new MembraneFactory(membranes);
            Invalidate();
        }

        public Bitmap GetScreenshot()
        {
            // Math.Max(1, ...) keeps a collapsed control from throwing in the Bitmap constructor.
            // Such a small rectangle then renders only the background.
            var bmp = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
            using (var g = Graphics.FromImage(bmp)) Render(g, new Rectangle(0, 0, bmp.Width, bmp.Height));
            return bmp;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Render(e.Graphics, ClientRectangle);
        }

        /// <summary>Draws the axes box and all objects of the factories into the rectangle.</summary>
        public void Render(Graphics g, Rectangle rect)
        {
            g.Clear(BackColor);
            // A rectangle under 10 pixels on either side gets only the cleared background.
            if (m_factory == null || rect.Width < 10 || rect.Height < 10) return;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            // The one extent computed here feeds the axes, the transform, the objects and the
            // membranes, so they all line up in the same box.
            var minmax = m_factory.MinMax(Raster);
            var t = new cTransform(minmax, m_normalize, m_rotation, m_elevation, m_distance, rect);
            if (Raster != eRaster.Off) DrawAxes(g, t, minmax, false);
            var objs = m_factory.CreateDrawObjects(t, minmax).ToList();
            if (m_membranes != null) objs.AddRange(m_membranes.CreateDrawObjects(t, minmax));
            // OrderBy is stable, so objects with equal md_Sort keep the factory's order, followed
            // by the membranes. Lower values are farther away (ProjectXY returns negated depth)
            // and are painted first, so nearer ones cover them.
            foreach (var o in objs.OrderBy(x => x.md_Sort)) o.Draw(this, g);
            // the labels stay readable over the surface
            if (Raster == eRaster.Labels) DrawAxes(g, t, minmax, true);
        }

        /// <summary>
        /// Render calls this twice. With labels false it draws the grey box edges and returns; with
        /// labels true it writes only the tick labels and legends. The return under MainAxes exits
        /// the whole method, and that is harmless here because the labels pass is a separate call.
        /// </summary>
        void DrawAxes(Graphics g, cTransform t, cMinMax3D m, bool labels)
        {
            var c = m.mi_Center3D;
            // Local helper that projects a data-space corner through the transform around the
            // extent's centre and keeps only the screen point.
            PointF P(double x, double y, double z) => t.Project(new cPoint3D(x, y, z), c).Coord;
            if (!labels)
            using (var pen = new Pen(Color.Gray))
            {
                g.DrawLine(pen, P(m.md_MinX, m.md_MinY, m.md_MinZ), P(m.md_MaxX, m.md_MinY, m.md_MinZ));
                g.DrawLine(pen, P(m.md_MinX, m.md_MinY, m.md_MinZ), P(m.md_MinX, m.md_MaxY, m.md_MinZ));
                g.DrawLine(pen, P(m.md_MinX, m.md_MinY, m.md_MinZ), P(m.md_MinX, m.md_MinY, m.md_MaxZ));
                if (Raster == eRaster.MainAxes) return;
                g.DrawLine(pen, P(m.md_MaxX, m.md_MinY, m.md_MinZ), P(m.md_MaxX, m.md_MaxY, m.md_MinZ));
                g.DrawLine(pen, P(m.md_MinX, m.md_MaxY, m.md_MinZ), P(m.md_MaxX, m.md_MaxY, m.md_MinZ));
            }
            if (!labels) return;
            using (var font = new Font("Arial", 8f))
            {
                Labels(g, font, eCoord.X, m.md_MinX, m.md_MaxX, v => P(v, m.md_MinY, m.md_MinZ));
                // Y labels run along the edge at MaxX; X and Z labels run along edges through the
                // minimum corner.
                Labels(g, font, eCoord.Y, m.md_MinY, m.md_MaxY, v => P(m.md_MaxX, v, m.md_MinZ));
                Labels(g, font, eCoord.Z, m.md_MinZ, m.md_MaxZ, v => P(m.md_MinX, m.md_MinY, v));
                for (int i = 0; i < 3; i++)
                {
                    if (string.IsNullOrEmpty(m_legends[i])) continue;
                    var at = i == 0 ? P(m.mi_Center3D.md_X, m.md_MinY, m.md_MinZ) : i == 1 ? P(m.md_MaxX, m.mi_Center3D.md_Y, m.md_MinZ) : P(m.md_MinX, m.md_MinY, m.md_MaxZ);
                    // The Z legend sits 28 pixels above the top of the Z axis. The X and Y legends
                    // sit 18 pixels below their axis midpoints.
                    g.DrawString(m_legends[i], font, Brushes.Black, at.X, at.Y + (i == 2 ? -28 : 18));
                }
            }
        }

        void Labels(Graphics g, Font font, eCoord axis, double min, double max, Func<double, PointF> at)
        {
            // Skips empty and inverted ranges, and also NaN bounds, since !(max > min) is true
            // when either bound is NaN.
            if (!(max > min)) return;
            double interval = NiceInterval(max - min);
            // Handlers are told the spacing chosen for this axis before its labels are drawn.
            FormatAxisInterval?.Invoke(new AxisIntervalParam { Axis = axis, Interval = interval });
            // The first tick is the smallest multiple of the interval not below min. The 1e-9
            // tolerance keeps a last tick equal to max despite floating-point drift. For example,
            // min 3, max 47 and interval 10 give ticks 10, 20, 30 and 40.
            for (double v = Math.Ceiling(min / interval) * interval; v <= max + interval * 1e-9; v += interval)
            {
                // A null from AxisLabel falls back to the axis format; a null FormatProvider makes
                // string.Format use the current culture.
                string text = AxisLabel?.Invoke(v, axis) ?? string.Format(FormatProvider, "{0:" + m_formats[(int)axis] + "}", v);
                var p = at(v);
                g.DrawString(text, font, Brushes.Black, p.X + 2, p.Y + 2);
            }
        }

        /// <summary>About five ticks: 1, 2 or 5 times a power of ten.</summary>
        public static double NiceInterval(double range)
        {
            // Range 47 gives raw 9.4, pow 1 and f 9.4, so the interval is 10. Range 0.8 gives raw
            // 0.16, pow 0.1 and f 1.6, so the interval is 0.2.
            double raw = range / 5, pow = Math.Pow(10, Math.Floor(Math.Log10(raw))), f = raw / pow;
            return (f < 1.5 ? 1 : f < 3.5 ? 2 : f < 7.5 ? 5 : 10) * pow;
        }

        #region geometry

        public class cPoint3D
        {
            public double md_X, md_Y, md_Z;
            public cPoint3D(double x, double y, double z) { md_X = x; md_Y = y; md_Z = z; }
        }

        public class cPoint2D
        {
            public PointF Coord;
            public double md_Depth;
            public cPoint2D(PointF coord, double depth = 0) { Coord = coord; md_Depth = depth; }
        }

        /// <summary>Extent of the data; with a raster the range is widened to whole tick intervals.</summary>
        public class cMinMax3D
        {
            /// <summary>
            /// The bounds start inverted, so the first point sets both of them. A set with no
            /// usable points stays inverted, and the constructor resets it to 0.
            /// </summary>
            public double md_MinX = double.MaxValue, md_MaxX = double.MinValue, md_MinY = double.MaxValue, md_MaxY = double.MinValue, md_MinZ = double.MaxValue, md_MaxZ = double.MinValue;
            public cPoint3D mi_Center3D;

            public cMinMax3D(cPoint3D[,] points, eRaster raster) : this(points.Cast<cPoint3D>(), raster) { }
            public cMinMax3D(cScatter[] points, eRaster raster) : this(points.Select(s => s.mi_Point3D), raster) { }

            cMinMax3D(IEnumerable<cPoint3D> points, eRaster raster)
            {
                // Null points are skipped entirely. A NaN height is ignored for Z only, and that
                // point's X and Y still widen the extent.
                foreach (var p in points.Where(p => p != null))
                {
                    md_MinX = Math.Min(md_MinX, p.md_X); md_MaxX = Math.Max(md_MaxX, p.md_X);
                    md_MinY = Math.Min(md_MinY, p.md_Y); md_MaxY = Math.Max(md_MaxY, p.md_Y);
                    if (!double.IsNaN(p.md_Z)) { md_MinZ = Math.Min(md_MinZ, p.md_Z); md_MaxZ = Math.Max(md_MaxZ, p.md_Z); }
                }
                if (md_MinX > md_MaxX) md_MinX = md_MaxX = 0;
                if (md_MinY > md_MaxY) md_MinY = md_MaxY = 0;
                if (md_MinZ > md_MaxZ) md_MinZ = md_MaxZ = 0;
                // A flat Z gets a unit range so its scale stays finite. Flat X or Y ranges stay
                // zero here and are clamped in cTransform instead.
                if (md_MaxZ == md_MinZ) md_MaxZ = md_MinZ + 1;
                mi_Center3D = new cPoint3D((md_MinX + md_MaxX) / 2, (md_MinY + md_MaxY) / 2, (md_MinZ + md_MaxZ) / 2);
            }
        }

        /// <summary>
        /// Projection: the data box is scaled to a unit cube (eNormalize.Separate: each axis on its
        /// own; MaintainXY: X and Y alike; MaintainXYZ: all alike), turned by the rotation around
        /// Z and the elevation, and seen in perspective from the given distance.
        /// </summary>
        public class cTransform
        {
            readonly double sx, sy, sz, cosR, sinR, cosE, sinE, dist, scale;
            readonly PointF origin;

            public cTransform(cMinMax3D m, eNormalize normalize, double rotation, double elevation, double distance, Rectangle rect)
            {
                // The 1e-300 floor prevents division by zero on a flat axis. Every offset from the
                // centre on that axis is zero, so the huge scale has no effect.
                double dx = Math.Max(m.md_MaxX - m.md_MinX, 1e-300), dy = Math.Max(m.md_MaxY - m.md_MinY, 1e-300), dz = Math.Max(m.md_MaxZ - m.md_MinZ, 1e-300);
                // Shared scales take the largest range, so the box keeps the data's proportions on
                // those axes. For example, MaintainXY with X range 10 and Y range 2 sets both to
                // 10, so Y spans a fifth of the box.
                if (normalize == eNormalize.MaintainXY) dx = dy = Math.Max(dx, dy);
                else if (normalize == eNormalize.MaintainXYZ) dx = dy = dz = Math.Max(dx, Math.Max(dy, dz));
                sx = 1 / dx; sy = 1 / dy; sz = 1 / dz;
                cosR = Math.Cos(rotation * Math.PI / 180); sinR = Math.Sin(rotation * Math.PI / 180);
                cosE = Math.Cos(elevation * Math.PI / 180); sinE = Math.Sin(elevation * Math.PI / 180);
                // The centred unit box reaches at most about 0.87 from the centre, so a distance
                // of at least 2 keeps dist + depth positive in Project.
                dist = Math.Max(2, distance);
                // A unit offset at zero depth maps to 0.45 of the shorter side, so the box fits
                // inside the rectangle.
                scale = Math.Min(rect.Width, rect.Height) * 0.45;
                origin = new PointF(rect.Left + rect.Width / 2f, rect.Top + rect.Height / 2f);
            }

            void View(double x, double y, double z, out double h, out double v, out double depth)
            {
                // First rotates around Z by the rotation angle, then tilts by the elevation about
                // the horizontal screen axis. h and v are the screen directions before
                // perspective.
                double xr = x * cosR - y * sinR, yr = x * sinR + y * cosR;
                h = xr;
                v = z * cosE - yr * sinE;
                depth = yr * cosE + z * sinE; // > 0: away from the viewer
            }

            public cPoint2D Project(cPoint3D p, cPoint3D center)
            {
                View((p.md_X - center.md_X) * sx, (p.md_Y - center.md_Y) * sy, (p.md_Z - center.md_Z) * sz, out double h, out double v, out double depth);
                // Perspective factor: nearer points (negative depth) grow and farther ones shrink;
                // at depth 0 the factor equals scale.
                double f = scale * dist / (dist + depth);
                // Screen Y grows downwards, so v is subtracted to make positive heights point up.
                return new cPoint2D(new PointF((float)(origin.X + h * f), (float)(origin.Y - v * f)), depth);
            }

            /// <summary>Sort value of a position in the XY plane: higher is nearer to the viewer.</summary>
            public double ProjectXY(double x, double y)
            {
                // Uses x and y as given, without the centring and axis scaling Project applies;
                // only rotation and elevation act on them.
                View(x, y, 0, out _, out _, out double depth);
                return -depth;
            }
        }

        public class cScatter
        {
            public cPoint3D mi_Point3D;
            public cPoint2D mi_Point2D;
            public Brush mi_Brush;
            /// <summary>
            /// A position from 0 to 1 passed to ColorScheme.GetColor when the point has no brush of
            /// its own.
            /// </summary>
            public double md_FactorZ;
            public bool mb_Combine;
            /// <summary>
            /// Link to the preceding point; DrawScatterCombined draws a line from that point's
            /// projection to this one.
            /// </summary>
            public cScatter mi_Previous;
            public cScatter(double x, double y, double z, Brush brush = null) { mi_Point3D = new cPoint3D(x, y, z); mi_Brush = brush; }
            public void SetPoint2D(cPoint2D p) => mi_Point2D = p;
        }

        public class cLine
        {
            public PointF CoordA, CoordB;
            public readonly eCoordLineOffset me_Offset;
            public readonly double md_Sort;
            public readonly Pen mi_Pen;
            public readonly int mi_Label;
            public cLine(eCoordLineOffset offset, double d_Sort, Pen pen, int label) { me_Offset = offset; md_Sort = d_Sort; mi_Pen = pen; mi_Label = label; }
        }

        public class cPolygon
        {
            public readonly double md_FactorZ;
            public readonly PointF[] mi_Points;
            public cPolygon(double factorZ, cPoint2D[] points) { md_FactorZ = factorZ; mi_Points = points.Select(p => p.Coord).ToArray(); }
        }

        #endregion

        #region draw objects

        /// <summary>One thing to draw; drawn in ascending order of md_Sort.</summary>
        public abstract class DrawObj
        {
            public readonly double md_Sort;
            public readonly bool mb_Transparent;
            protected DrawObj(double d_Sort, bool transparent) { md_Sort = d_Sort; mb_Transparent = transparent; }
            public abstract void Draw(Graph3D graph, Graphics i_Graph);
        }

        internal class DrawPolygon : DrawObj
        {
            protected readonly cPolygon mi_Polygon;
            public DrawPolygon(cPolygon polygon, double d_Sort) : base(d_Sort, false) { mi_Polygon = polygon; }
            public override void Draw(Graph3D graph, Graphics g)
            {
                // The colour is looked up at draw time, so replacing ColorScheme changes the next
                // render without rebuilding objects.
                using (var b = new SolidBrush(graph.ColorScheme.GetColor(mi_Polygon.md_FactorZ))) g.FillPolygon(b, mi_Polygon.mi_Points);
            }
        }

        internal class DrawPolygonWithLine : DrawPolygon
        {
            readonly Pen mi_Pen;
            public DrawPolygonWithLine(cPolygon polygon, double d_Sort, Pen pen) : base(polygon, d_Sort) { mi_Pen = pen; }
            public override void Draw(Graph3D graph, Graphics g)
            {
                base.Draw(graph, g);
                g.DrawPolygon(mi_Pen, mi_Polygon.mi_Points);
            }
        }

        internal class DrawLine : DrawObj
        {
            readonly cLine mi_Line;
            /// <summary>
            /// The added 0.5 sorts a line after every object whose sort value equals the line's
            /// own, so the line is painted over them.
            /// </summary>
            public DrawLine(cLine line) : base(line.md_Sort + 0.5, false) { mi_Line = line; }
            public override void Draw(Graph3D graph, Graphics g) => g.DrawLine(mi_Line.mi_Pen, mi_Line.CoordA, mi_Line.CoordB);
        }

        internal class DrawScatterSingle : DrawObj
        {
            protected readonly cScatter mi_Scatter;
            public DrawScatterSingle(cScatter scatter, double d_Sort) : base(d_Sort, false) { mi_Scatter = scatter; }
            public override void Draw(Graph3D graph, Graphics g)
            {
                var p = mi_Scatter.mi_Point2D.Coord;
                // A temporary brush is created and disposed only when the point carries none; a
                // supplied brush is used as it is.
                using (var own = mi_Scatter.mi_Brush == null ? new SolidBrush(graph.ColorScheme.GetColor(mi_Scatter.md_FactorZ)) : null)
                    g.FillEllipse(mi_Scatter.mi_Brush ?? own, p.X - 3, p.Y - 3, 6, 6);
            }
        }

        internal class DrawScatterCombined : DrawScatterSingle
        {
            public DrawScatterCombined(cScatter scatter, double d_Sort) : base(scatter, d_Sort) { }
            public override void Draw(Graph3D graph, Graphics g)
            {
                // With no projected previous point, the line collapses to this point. mi_Previous
                // itself must be non-null here.
                using (var pen = new Pen(mi_Scatter.mi_Brush ?? new SolidBrush(graph.ColorScheme.GetColor(mi_Scatter.md_FactorZ)), 2))
                    g.DrawLine(pen, mi_Scatter.mi_Previous.mi_Point2D?.Coord ?? mi_Scatter.mi_Point2D.Coord, mi_Scatter.mi_Point2D.Coord);
            }
        }

        #endregion
    }

    /// <summary>Source of the draw objects of one kind of chart (surface, scatter).</summary>
    public abstract class ChartFactoryBase
    {
        public abstract int TotalPoints { get; }
        internal abstract Graph3D.cMinMax3D MinMax(Graph3D.eRaster raster);
        internal abstract IEnumerable<Graph3D.DrawObj> CreateDrawObjects(Graph3D.cTransform mi_Transform, Graph3D.cMinMax3D mi_MinMax);
    }

    /// <summary>Colour schemes for the heights.</summary>
    public static class ColorSchema
    {
        public enum eSchema { Monochrome, Rainbow1, Rainbow2 }

        public static Color[] GetSchema(eSchema schema)
        {
            // Colours run from low to high heights, and any value other than Monochrome or
            // Rainbow1 yields Rainbow2.
            switch (schema)
            {
                case eSchema.Monochrome: return new[] { Color.FromArgb(220, 220, 255), Color.FromArgb(0, 0, 160) };
                case eSchema.Rainbow1: return new[] { Color.Red, Color.Yellow, Color.Lime, Color.Cyan, Color.Blue };
                default: return new[] { Color.Blue, Color.Cyan, Color.Lime, Color.Yellow, Color.Orange, Color.Red };
            }
        }
    }

    /// <summary>Colour of a height factor 0..1 along the scheme; brightness lifts the dark end.</summary>
    public class ColorSchemeTools
    {
        readonly Color[] m_colors;
        readonly float m_brightness;

        public ColorSchemeTools(Color[] colors, float brightness)
        {
            // Null or empty arrays fall back to Rainbow2, so GetColor always has at least one
            // colour to pick.
            m_colors = colors != null && colors.Length > 0 ? colors : ColorSchema.GetSchema(ColorSchema.eSchema.Rainbow2);
            m_brightness = brightness;
        }

        public Color GetColor(double factor)
        {
            if (double.IsNaN(factor) || double.IsInfinity(factor)) factor = 0;
            // NaN and infinite factors count as 0, and others are clamped to 0..1 and scaled to a
            // colour index. With the six Rainbow2 colours, 0.5 gives 2.5, which is halfway between
            // Lime and Yellow.
            factor = Math.Max(0, Math.Min(1, factor)) * (m_colors.Length - 1);
            // Capping at Length - 2 keeps i + 1 valid. For factor 1 with six colours, i is 4 and f
            // is 1, which gives exactly Red.
            int i = Math.Min(m_colors.Length - 2, (int)factor);
            // Only a one-colour array makes i -1; that single colour is returned.
            if (i < 0) return m_colors[0];
            double f = factor - i;
            Color a = m_colors[i], b = m_colors[i + 1];
            // Each channel is interpolated linearly and truncated to int, and the result is fully
            // opaque.
            return Color.FromArgb((int)(a.R + (b.R - a.R) * f), (int)(a.G + (b.G - a.G) * f), (int)(a.B + (b.B - a.B) * f));
        }
    }
}
