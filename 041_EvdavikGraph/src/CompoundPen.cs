/*
 * Draws one line or curve as several parallel colored bands using GDI+ pen compound arrays, either
 * as several pens that each cover one band or as one pen that covers a chosen band.
 */
using Evdavik.StyleEditor;
using System;
using System.Drawing;

namespace Evdavik.Graph
{
  /// <summary>
  /// This proxy implements a List of colors that determine the color on different parts of a curve (such as green and yellow for a fever). These individual pens are compounded to get one spectral pen.
  /// </summary>
  public class CompoundPen : IPrivatePen, IDisposable
  {
    protected Pen[] strips;

    /// <summary>
    /// Makes one full-width pen per color, each with the same optional start and end caps adapted
    /// to the zoom. With more than one color, each pen's CompoundArray limits it to its own band:
    /// for three colors pv = 1/3, so the arrays are [0,0,0,0.333,1,1], [0,0,0.333,0.667,1,1] and
    /// [0,0,0.667,1,1,1]. The outer [0,0] and [1,1] pairs are zero-width edge bands, and the middle
    /// pair is the visible strip. Math.Min keeps the rounded float sum from going past 1. With a
    /// single color, the pen covers the whole width.
    /// </summary>
    public CompoundPen(Color[] colors, float totalwidth, CustomLineCaps? startcap, CustomLineCaps? endcap, float zoom)
    {
      strips = new Pen[colors.Length];
      for (int c = 0; c < colors.Length; c++)
      {
        strips[c] = new Pen(colors[c]);
        strips[c].Width = totalwidth;
        if (startcap.HasValue)
        {
          Cap.Adapt(strips[c], (CustomLineCaps)startcap, true, zoom);
        }
        if (endcap.HasValue)
        {
          Cap.Adapt(strips[c], (CustomLineCaps)endcap, false, zoom);
        }
      }
      if (colors.Length > 1)
      {
        float pv = 1.0f / colors.Length;
        //segments
        float[] cpat = new float[6];
        cpat[0] = 0.0f;
        cpat[1] = 0.0f;
        cpat[2] = 0.0f;
        cpat[4] = 1.0f;
        cpat[5] = 1.0f;
        for (int c = 0; c < strips.Length; c++)
        {
          // The end of band c is the start of band c plus pv; after this pen is set, that end
          // becomes the next band's start.
          cpat[3] = Math.Min(1.0f, cpat[2] + pv);
          strips[c].CompoundArray = cpat;
          cpat[2] = cpat[3];
        }
      }
    }
    /// <summary>
    /// Makes one pen that draws only band `strip` of `stripcount` equal bands. For example,
    /// stripcount 4 and strip 1 give [0,0,0.25,0.5,1,1]. A strip index at or beyond stripcount
    /// clamps both edges to 1, giving a zero-width band. A stripcount of 1 or less leaves the pen
    /// solid across the full width.
    /// </summary>
    public CompoundPen(Brush br, float totalwidth, int stripcount, int strip)
    {
      strips = new Pen[1];
      strips[0] = new Pen(br);
      strips[0].Width = totalwidth;
      if (stripcount > 1)
      {
        float pv = 1.0f / stripcount;
        //segments
        float[] cpat = new float[6];
        cpat[0] = 0.0f;
        cpat[1] = 0.0f;
        cpat[2] = Math.Min(1.0f, strip * pv);
        cpat[3] = Math.Min(1.0f, (strip + 1) * pv);
        cpat[4] = 1.0f;
        cpat[5] = 1.0f;
        strips[0].CompoundArray = cpat;
      }
    }

    /// <summary>
    /// Draws the same points once per pen, in the order of the colors, so each pen fills its own
    /// band of the same path.
    /// </summary>
    public void DrawLine(Graphics g, PointF[] pts)
    {
      foreach (Pen p in strips)
      {
        g.DrawLines(p, pts);
      }
    }
    /// <summary>
    /// An exception from any strip stops the loop and is not passed on, so the remaining strips of
    /// that curve are not drawn.
    /// </summary>
    public void DrawCurve(Graphics g, PointF[] pts)
    {
      try
      {
        foreach (Pen p in strips)
        {
          g.DrawCurve(p, pts);
        }
      }
      catch (Exception x)
      {
        string msg = x.Message;
      }
    }
    /// <summary>
    /// Frees every pen in strips.
    /// </summary>
    public void Dispose()
    {
      foreach (Pen p in strips)
        p.Dispose();
    }
  }
}
