/*
 * Carries what one drawing pass hands to each object: the target Graphics, clip rectangle, shape
 * template and level flags, plus per-object fields the caller changes between objects. The
 * constructor sets drawing of outline and fill at full opacity (alpha 255).
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.Graph
{
  public class DrawInfo
  {
    public readonly ShapeTemplate m_shapetemplate;
    public readonly Graphics m_graphics;
    [Flags]
      public enum LevelState {basic=0x0,active=0x1,transparent=0x2,networkmode=0x4,animation=0x8,strikout=0x10};
    public LevelState m_LevelState;
    public int m_State;
    public RectangleF m_clipRect;
    public int m_alpha;
    [Flags]
        public enum DrawParts { none = 0x0, outline = 0x1, lines = outline, fill = 0x2, shadow = 0x4 };
    public DrawParts m_parts;
    public GraphObject m_object;
    public IPrivatePen m_overwritePen;
    public Brush m_strikeOutBrush1;
    public Brush m_strikeOutBrush2;
    public Brush m_strikeOutBrush3;
    public int m_DrawTick; // windows tick, used by animated objects (e.g. booleans)
    public object m_AnimatedObject;

    public DrawInfo(Graphics g, RectangleF r, ShapeTemplate shapetemplate)
    {
        m_graphics = g;
        m_clipRect = r;
        m_parts = DrawParts.outline | DrawParts.fill;
        m_alpha = 255;
        m_shapetemplate = shapetemplate;
    }
  }
}
