/*
 * Describes one toolbar tool as read by XmlSerializer and turns it into a button and a drawing
 * tool. CreateTool must be called before Button is read, because it stores the manager's shape
 * template, and CreateImage and the tooltip fallback look up Species in that template. The button
 * is built on first access and then reused. Its image comes from a file path, else a named
 * resource, else a 16×16 picture painted from the species' node shape, else none.
 */
using System;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using Evdavik.Graph;

namespace Evdavik.Tools
{
  public class Tool
  {
    [XmlAttribute]
    public string name;
    public string Text;
    public string ToolTip;
    public string Image;
    public Color TransparentColor;
    public string Species;
    [XmlElement("ToolType")]
    public ToolType toolType;
    public int HideOnLevel;
    /// <summary>
    /// Split on commas in CreateTool; the parts are not trimmed, so "a, b" gives "a" and " b".
    /// </summary>
    public string CanStartAt; //coma separated
    public string CanEndAt; //coma separated

    private System.Windows.Forms.ToolStripItem m_Button;
    private ShapeTemplate m_shapetemplate;

    /// <summary>
    /// If Image is set, it is loaded as a file when a file with that path exists; otherwise it is
    /// looked up as a resource of that name. If Image is empty and Species is set, m_shapetemplate
    /// must already be set, because the lookup below reads it.
    /// </summary>
    public Image CreateImage()
    {
      // if a file name was given, get from file
      if (!string.IsNullOrEmpty(Image))
      {
        FileInfo fi = new FileInfo(Image);
        return fi.Exists ? System.Drawing.Image.FromFile(fi.FullName)
                         : (Image)Graph.Properties.Resources.ResourceManager.GetObject(Image);
      }

      //or easier generate from species
      if (Species != null && m_shapetemplate.species.species.TryGetValue(Species, out GraphSpecies sp) && sp.IsNode && sp.Shape != null)
      {
        // The species shape is painted into Rectangle(0,1,15,14), so it covers x 0–15 and y 1–15
        // of the 16×16 bitmap.
        System.Drawing.Image img = new Bitmap(16, 16);
        Graphics g = Graphics.FromImage(img);
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
        var s = new PaintNodeShape(sp.Shape.Name, m_shapetemplate);
        using (var fnt = new Font("Arial", 10.0f))
          s.Paint(g, new Rectangle(0, 1, 15, 14), fnt);

        g.Dispose();
        return img;
      }

      return null;
    }

    [XmlIgnore]
    public virtual System.Windows.Forms.ToolStripItem Button
    {
      // Built once and cached in m_Button, so later reads return the same item and later changes
      // to the fields do not reach it.
      get
      {
        if (m_Button == null)
        {
          switch (toolType)
          {
            // A separator gets none of the text, tooltip or image settings below.
            case ToolType.Separator:
              m_Button = new System.Windows.Forms.ToolStripSeparator();
              break;
            default:
              m_Button = new System.Windows.Forms.ToolStripButton();
              m_Button.Text = Text;
              m_Button.Name = name;
              m_Button.Tag = name;
              m_Button.ImageTransparentColor = TransparentColor;
              // An explicit ToolTip takes priority; otherwise the tooltip is the species label for
              // the current culture, if the species is found.
              if (!string.IsNullOrEmpty(ToolTip))
              {
                m_Button.ToolTipText = ToolTip;
              }
              else if (m_shapetemplate != null && !string.IsNullOrEmpty(Species))
              {
                if (m_shapetemplate.species.species.TryGetValue(Species, out Graph.GraphSpecies sp) && sp != null) m_Button.ToolTipText = sp.Label.Current();
              }
              m_Button.Image = CreateImage();
              break;
          }
        }
        return m_Button;
      }
    }

    /// <summary>
    /// m_shapetemplate is assigned before Button is read in the cases below, which the image and
    /// tooltip lookups need. Only the Rect and Line types add a tool; every other type, separators
    /// included, adds nothing here.
    /// </summary>
    public void CreateTool(ToolManager manager)
    {
      m_shapetemplate = manager.Template;
      try
      {
        switch (toolType)
        {
          case ToolType.Rect:
            manager.AddTool(new Graph.RectTool(manager, name, Species, HideOnLevel), (System.Windows.Forms.ToolStripButton)Button);
            break;
          case ToolType.Line:
            // An empty or missing list becomes null rather than an empty array.
            string[] canend = string.IsNullOrEmpty(CanEndAt) ? null : CanEndAt.Split(',');
            string[] canstart = string.IsNullOrEmpty(CanStartAt) ? null : CanStartAt.Split(',');
            manager.AddTool(new Graph.LineTool(manager, name, Species, HideOnLevel, canstart, canend), (System.Windows.Forms.ToolStripButton)Button);
            break;
        }
      }
      catch (Exception)
      {
        throw;
      }
    }
  }
  /// <summary>
  /// Root of the tool list: each &lt;Tool&gt; element becomes one entry in tools.
  /// </summary>
  public class ToolDefinition
  {
    [XmlElement("Tool")]
    public Tool[] tools;
  }
}
