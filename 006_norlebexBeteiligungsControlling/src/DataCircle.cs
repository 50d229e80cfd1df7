/*
 * Draws colored markers from a nine-color palette, either as a shaded ball or as a flat disk.
 */
using Evdavik.Elements.Chart;
using System.Drawing;
using System.Windows.Forms;

namespace norlebex.BeteiligungsControlling
{
    public class DataCircle 
    {
		protected static Color[] Colors  = {Color.Red,Color.Orange ,Color.Yellow,Color.Lime,Color.Green,Color.Cyan,Color.Magenta,Color.Blue,Color.Black};
        public static void DrawBall(int colorindex, Graphics g, PointF pos , float diameter)
        {
            
            var rect = new RectangleF(pos.X - diameter / 2, pos.Y-diameter/2,diameter,diameter);
            // Indices 0 to 8 pick a palette color directly; above that the fill is
            // Colors[colorindex % 9], unless that position equals colorindex / 9, as with 10 (1
            // and 1), which gives white.
            var color = (colorindex < 9 || colorindex % 9 != colorindex / 9) ? Colors[colorindex % 9] : Color.White;

            var b = new Ball(ControlPaint.LightLight(color), color);

            b.Draw(g, rect);
        }
        public static void DrawCircle(int colorindex, Graphics g, PointF pos, float diameter)
        {

            var rect = new RectangleF(pos.X - diameter / 2, pos.Y - diameter / 2, diameter, diameter);
            var color = !(colorindex >= 9 && colorindex % 9 == colorindex / 9) ? Colors[colorindex % 9] : Color.White;

            using (var brush = new SolidBrush(color)) g.FillEllipse(brush, rect);
            // From index 9 on, a ring of width 3 in Colors[colorindex / 9] encloses the fill, so
            // index 11 draws an orange ring around a yellow disk.
            if (colorindex>=9) using (var pen = new Pen(Colors[colorindex / 9], 3)) g.DrawEllipse(pen, rect);
        }
    }
}
