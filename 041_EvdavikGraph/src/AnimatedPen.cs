/*
 * Wraps one Pen made from a given brush behind IPrivatePen, so that lines and curves are drawn
 * with it until Dispose frees it.
 */
using System;
using System.Drawing;

namespace Evdavik.Graph
{
  public class AnimatedPen : IPrivatePen, IDisposable
  {
    private Pen pen;

    public AnimatedPen(Brush br)
    {
      pen = new Pen(br);
    }

    public void DrawLine(Graphics g, PointF[] points)
    {
      g.DrawLines(pen, points);
    }

    public void DrawCurve(Graphics g, PointF[] points)
    {
      g.DrawCurve(pen, points);
    }

    public void Dispose()
    {
      pen.Dispose();
    }
  }
}
