using System.Drawing;
using System.Drawing.Drawing2D;

using Evdavik.StyleEditor;
using Evdavik.Styles;

namespace Evdavik.Graph
{
    /// <summary>
    /// Base class for graph shapes.
    /// </summary>
    public abstract class GraphShape
    {
        private string m_name;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public GraphShape()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="name">Shape name.</param>
        public GraphShape(string name) : this()
        {
            this.m_name = name;
        }

        /// <summary>
        /// Gets or sets the shape name.
        /// </summary>
        public string Name
        {
            get { return this.m_name; }
            protected set { this.m_name = value; }
        }

        /// <summary>
        /// Creates a pen used to draw this shape.
        /// </summary>
        /// <param name="styles">Styles.</param>
        /// <param name="alpha">Alpha transparency level.</param>
        /// <param name="zoom">Zoom value.</param>
        public virtual Pen CreatePen(VisualStyles styles, int alpha, float zoom)
        {
            // The alpha argument replaces the line color's own alpha and must be 0 to 255. A width
            // of zero or less is drawn as 1.
            return new Pen(Color.FromArgb(alpha, styles.LineColor),
                           styles.LineWidth <= 0 ? 1 : styles.LineWidth) {DashStyle = styles.LineStyle};
        }

        /// <summary>
        /// Creates a brush used to fill this shape.
        /// </summary>
        /// <param name="styles">Styles.</param>
        /// <param name="alpha">Alpha transparency level.</param>
        /// <param name="r">Rectangle where the brush fills.</param>
        public virtual Brush CreateBrush(VisualStyles styles, int alpha, RectangleF r)
        {
            Color color = styles.FillColor;
            // An empty or transparent fill yields the shared Brushes.Transparent, which callers
            // must not dispose.
            if (color.IsEmpty || color == Color.Transparent)
                return Brushes.Transparent;

            LinearGradientMode? gradient = styles["Gradient"];
            HatchStyle? hatch = styles["Hatch"];

            // A gradient takes precedence over a hatch when both are set.
            if (gradient != null)
            {
                // The rectangle r needs nonzero width and height. TileFlipXY mirrors the gradient
                // outside r so adjacent tiles join without seams.
                LinearGradientBrush gradientBrush =
                        new LinearGradientBrush(r, Color.FromArgb(alpha, styles.FillColor),
                                                Color.FromArgb(alpha, styles["FillForeground"]), gradient.Value)
                        { WrapMode = WrapMode.TileFlipXY };

                return gradientBrush;
            }
            else if (hatch != null)
            {
                // FillForeground draws the hatch lines over a FillColor background.
                HatchBrush hatchedBrush = new HatchBrush(hatch.Value, Color.FromArgb(alpha, styles["FillForeground"]),
                                                         Color.FromArgb(alpha, styles.FillColor));
                return hatchedBrush;
            }
            else
                return new SolidBrush(Color.FromArgb(alpha, styles.FillColor));
        }

        /// <summary>
        /// Creates a brush used to paint text labels of this shape.
        /// </summary>
        /// <param name="styles">Styles.</param>
        /// <param name="alpha">Alpha transparency level.</param>
        public virtual Brush CreateTextBrush(VisualStyles styles, int alpha)
        {
            Color color = styles.TextColor;
            // Same rule as the fill: no color gives the shared transparent brush.
            if (color.IsEmpty || color == Color.Transparent)
                return Brushes.Transparent;

            return new SolidBrush(Color.FromArgb(alpha, styles.TextColor));
        }

    }
}
