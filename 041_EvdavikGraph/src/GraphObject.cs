/*
 * Defines the abstract base of diagram shapes and lines: subclasses supply drawing, hit testing,
 * geometry and anchor points, while this class handles selection and visibility state, object IDs,
 * style and species links, and repainting. Repaints are demand-driven: an object raises
 * AskInvalidate to collect the views showing it, and each visible change is wrapped in
 * ModifyItemStruct, which records the outline before the change and invalidates the combined old
 * and new outline afterwards. Species, species name and template are kept in step, and the Styles
 * getter falls back to the species' styles when the object's own are null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;
using System.Xml;
using System.Xml.Serialization;
using Evdavik.Properties;
using Evdavik.StyleEditor;
using Evdavik.Styles;

namespace Evdavik.Graph
{
  /// <summary>
  /// Abstrakte Basisklasse für Formen und Linien, dient zur Darstellung von FTDT Diagrammen
  /// </summary>
  public abstract class GraphObject : PropertyProvider, IDrawable,IStyledObject
  {
    /////////////////////////////////////
    //    Konstruktor, Destruktor
    /////////////////////////////////////
    /// <summary>
    /// Default-Konstruktor.
    /// </summary>
    public GraphObject()
    {
      // Each object starts with its own style set, so the species fallback in Styles applies only
      // after Styles is set to null.
      this.Styles = new VisualStyles();
      PropertyChanged += new PropertyChangedDelegate(OnPropertyChanged);
    }

    public abstract LineStyles BrowsableStyles { get; }

    #region IDrawable Members

    public abstract void Draw(DrawInfo di);

    #endregion
    #region HitTest Functions
    /// <summary>
    /// HitTest code
    /// </summary>
    public abstract void HitTest(HitTestInfo hti);
    #endregion
    #region Move and Resize, rectangle functions
    public abstract RectangleF BoundingRectangle { get; }
    public abstract GraphicsPath BoundingPath { get; }

    protected abstract GraphicsPath ExactPath(float zoom);

    /// <summary>
    /// Returns the exact path plus its outline widened by a pen tolerance/zoom document units wide,
    /// a band about tolerance screen pixels across centred on the edge. At zoom 2 and tolerance 4
    /// the pen is 2 units wide, 4 pixels on screen, reaching 2 pixels each side. The caller owns
    /// and disposes the result.
    /// </summary>
    protected virtual GraphicsPath TolerantPath(float zoom, float tolerance)
    {
      GraphicsPath thin = ExactPath(zoom);
      GraphicsPath thick = (GraphicsPath)thin.Clone();
      using (Pen p = new Pen(Brushes.Black, tolerance / zoom))
        thin.Widen(p);
      thin.CloseFigure();
      thick.AddPath(thin, true);
      thin.Dispose();
      return thick;
    }

    #endregion
    #region Auto Connection Points
    public abstract PointF AnchorSpot(int nr);
    #endregion
    #region Save and Load
    #endregion
    #region Events
    public delegate void AskInvalidateDelegate(List<IInvalidatable> listener);
    public event AskInvalidateDelegate AskInvalidate;
    public delegate void MovedResizedDelegate(GraphObject sender);
    public event MovedResizedDelegate MovedResized;
    protected void OnMovedResized()
    {
      if (MovedResized != null)
      {
        MovedResized(this);
      }
    }
    public event MovedResizedDelegate MovingResizing;
    protected void OnMovingResizing()
    {
      if (MovingResizing != null)
      {
        MovingResizing(this);
      }
    }
    public delegate void PaintEventHandler(GraphObject sender, DrawInfo di);
    public event PaintEventHandler PaintBelow;
    public event PaintEventHandler PaintOnTop;
    /// <summary>
    /// Only a change of the "Titel" property repaints here; other properties rely on their own
    /// invalidation.
    /// </summary>
    protected void OnPropertyChanged(PropertyProvider obj, string property, object oldvalue, object newvalue)
    {
      // handle invalidate on property change
      if (property == "Titel")
      {
        InvalidateAll();
      }
    }
    float m_strikeout;
    [XmlIgnore]
    public float Strikeout
    {
      get
      {
        return m_strikeout;
      }
      set
      {
        m_strikeout = value;
      }
    }
    

    /// <summary>
    /// Mouse hovers over an object
    /// </summary>
    /// <param name="mode"></param>
    public virtual void MouseEnter(int mode)
    {
    }
    /// <summary>
    /// Mouse leaves an object
    /// </summary>
    /// <param name="mode"></param>
    public virtual void MouseLeave(int mode)
    {
    }


    protected void OnPaintBelow(DrawInfo di)
    {
      if (PaintBelow != null)
      {
        PaintBelow(this, di);
      }
    }
    protected void OnPaintOnTop(DrawInfo di)
    {
      if (PaintOnTop != null)
      {
        PaintOnTop(this, di);
      }
    }

    string m_OID;
    [XmlAttribute]
    [Browsable (false)]
    public string OID
    {
        get
        {
            return m_OID;
        }
        set
        {
            m_OID = value;
        }
    }
    #endregion
    #region Invalidate
    /// <summary>
    /// Starts with an empty list that AskInvalidate handlers fill with the views showing this
    /// object; with no handler the result is empty and nothing repaints.
    /// </summary>
    protected IInvalidatable[] OnAskInvalidate()
    {
      List<IInvalidatable> listener;
      listener = new List<IInvalidatable>();
      if (AskInvalidate != null)
        AskInvalidate(listener);
      return listener.ToArray();
    }
    /// <summary>
    /// Maps a document rectangle into the view's coordinates and invalidates that region; any
    /// exception from the transform or the control is caught and ignored.
    /// </summary>
    protected void OnInvalidate(IInvalidatable ii, RectangleF r)
    {
      try
      {

        Region reg = new Region(r);
        reg.Transform(ii.Transform);
        ii.Control.Invalidate(reg);
      }
      catch (Exception)
      {
      }
    }
    protected void OnInvalidate(IInvalidatable ii, GraphicsPath docPath)
    {
      try
      {
        // The path is cloned because Transform changes it in place, which keeps the caller's path
        // in document coordinates.
        using (GraphicsPath cloned = (GraphicsPath)docPath.Clone())
        {
          cloned.Transform(ii.Transform);
          // The bounds are widened outward to whole pixels; for example a left edge of 10.7 becomes 10.
          RectangleF b = cloned.GetBounds();
          ii.Control.Invalidate(Rectangle.FromLTRB((int)Math.Floor(b.Left), (int)Math.Floor(b.Top),
            (int)Math.Ceiling(b.Right), (int)Math.Ceiling(b.Bottom)));
        }
      }
      catch (Exception)
      {
      }
    }
    /// <summary>
    /// Create one just before a change that affects appearance and call InvalidateAfterModify after
    /// it, so both old and new areas repaint; a node moved elsewhere clears its old image and draws
    /// the new one. Paths are captured per view because the tolerance depends on each view's zoom.
    /// </summary>
    protected class ModifyItemStruct
    {
      protected GraphObject m_obj;
      IInvalidatable[] listener;
      GraphicsPath[] paths;
      public ModifyItemStruct(GraphObject obj)
      {
        m_obj = obj;
        listener = obj.OnAskInvalidate();
        if (listener.Length > 0)
        {
          paths = new GraphicsPath[listener.Length];
          for (int i = 0; i < paths.Length; i++)
          {
            paths[i] = m_obj.TolerantPath(listener[i].Zoom, 4);
          }
        }
      }
      /// <summary>
      /// Variant for one known view, skipping AskInvalidate.
      /// </summary>
      public ModifyItemStruct(GraphObject obj, IInvalidatable ii)
      {
        m_obj = obj;
        listener = new IInvalidatable[1];
        listener[0] = ii;
        paths = new GraphicsPath[1];
        paths[0] = m_obj.TolerantPath(listener[0].Zoom, 4);
      }
      /// <summary>
      /// Paths are disposed and set to null, so a second call does nothing; with no views at
      /// construction there is nothing to do.
      /// </summary>
      public void InvalidateAfterModify()
      {
        if (paths != null)
        {
          for (int i = 0; i < paths.Length; i++)
          {
            // The captured outline is closed and the current one appended unconnected, so the two
            // stay separate shapes.
            paths[i].CloseFigure();
            using (GraphicsPath now = m_obj.TolerantPath(listener[i].Zoom, 4))
              paths[i].AddPath(now, false);
            m_obj.OnInvalidate(listener[i], paths[i]);
            paths[i].Dispose();
          }
          paths = null;
        }
      }
    }
    /// <summary>
    /// Repaints the current outline in every view that reports this object, with no before-state.
    /// </summary>
    public virtual void InvalidateAll()
    {
      foreach (IInvalidatable ii in OnAskInvalidate())
      {
        using (GraphicsPath path = this.TolerantPath(ii.Zoom, 4))
          OnInvalidate(ii, path);
      }
    }
    #endregion
    #region Selection
    /// <summary>
    /// Bit flags kept in m_state; selection, hiding and strikeout bits are independent and combined
    /// with OR.
    /// </summary>
    [Flags]
    public enum State 
    {
      normal         = 0x00,
      none           = normal,
      masterselected = 0x0001, // this is the master selected object (mouse, label, anchor, hittest)
      moving         = 0x0002,
      resize         = 0x0004,
      labeledit      = 0x0008,
      hidden         = 0x0010,
      slaveselected  = 0x0020,

      strikeout1     = 0x0400,
      strikeout2     = 0x0800,
      strikeout3     = 0x1000,


      /// <summary>
      /// Mask of the three strikeout bits, 0x400 | 0x800 | 0x1000.
      /// </summary>
      strikeout      = 0x1C00,
    };

    State m_state;

    [Browsable(false)]
    [XmlIgnore]
    public bool Selected
    {
      get
      {
        return (m_state & (State.masterselected | State.slaveselected)) != 0;
      }
    }
    /// <summary>
    /// Clears both master and slave bits and repaints, but only if either was set; removal from a
    /// layer's selection list is up to the caller.
    /// </summary>
    public void Unselect()
    {
      if ((m_state & (State.masterselected | State.slaveselected)) != 0)
      {
        ModifyItemStruct mis = new ModifyItemStruct(this);
        m_state &= ~(State.masterselected | State.slaveselected);
        mis.InvalidateAfterModify();
      }
    }
    [Browsable(false)]
    [XmlIgnore]
    public bool MasterSelected
    {
      get
      {
        return (m_state & State.masterselected) != 0;
      }
      set
      {
        // Each such setter acts only on a real change and wraps it in ModifyItemStruct so the
        // affected area repaints once.
        if (value != ((m_state & State.masterselected) != 0))
        {
          ModifyItemStruct m = new ModifyItemStruct(this);
          if (value)
          {
            m_state |= State.masterselected;
          }
          else
          {
            m_state &= ~State.masterselected;
          }
          m.InvalidateAfterModify();
        }
      }
    }
    [Browsable(false)]
    [XmlIgnore]
    public bool SlaveSelected
    {
      get
      {
        return (m_state & State.slaveselected) != 0;
      }
      set
      {
        if (value != ((m_state & State.slaveselected) != 0))
        {
          ModifyItemStruct m = new ModifyItemStruct(this);
          if (value)
          {
            m_state |= State.slaveselected;
          }
          else
          {
            m_state &= ~State.slaveselected;
          }
          m.InvalidateAfterModify();
        }
      }
    }
    [Browsable(false)]
    [XmlIgnore]
    public bool Hidden
    {
      get
      {
        return (m_state & State.hidden) != 0;
      }
      set
      {
        if (value != ((m_state & State.hidden) != 0))
        {
          ModifyItemStruct m = new ModifyItemStruct(this);
          if (value)
          {
            m_state |= State.hidden;
          }
          else
          {
            m_state &= ~State.hidden;
          }
          m.InvalidateAfterModify();
        }
      }
    }
    [Browsable(false)]
    [XmlIgnore]
    public State StrikeoutMode
    {
      get
      {
        return m_state & State.strikeout;
      }
      set
      {
        // Only bits inside the strikeout mask are compared and stored; setting strikeout2 | hidden
        // stores only strikeout2.
        if ((value & State.strikeout) != (m_state & State.strikeout))
        {
          ModifyItemStruct m = new ModifyItemStruct(this);
          m_state &= ~State.strikeout;
          m_state |= value & State.strikeout;
          m.InvalidateAfterModify();
        }
      }
    }
    #endregion
    #region Graph specific Properties accessed by the browser
    [Browsable(false)]
    [XmlIgnore]
    public virtual string text
    {
      get
      {
        // Without a template there is no item store to read, so empty text is returned.
        if (Template == null)
        {
          return "";
        }
        else
        {
          return get_ItemObject<string>("Titel");
        }
      }
      set
      {
        // The title is stored as the "Titel" item, and the wrapping ModifyItemStruct repaints the
        // old and new areas.
        ModifyItemStruct m = new ModifyItemStruct(this);
        set_ItemObject<string>("Titel", value);
        m.InvalidateAfterModify();
      }
    }
    #endregion
    #region IStyledObject Members
    VisualStyles m_styles;
    public VisualStyles Styles
    {
      get
      {
        // With no own styles the species' styles are returned, shared by every object of that
        // species that has none of its own.
        if (m_styles == null && this.Species != null)
        {
          return Species.Styles;
        }
        else
        {
          return m_styles;
        }
      }
      set
      {
        // Handlers and Owner move from the old style set to the new one so only the current set
        // repaints this object, and ParentChanged tells listeners the style source changed.
        if (m_styles != value)
        {
          if (m_styles != null)
          {
            m_styles.StyleChanged -= this.OnStyleChanged;
            m_styles.Owner = null;
          }
          m_styles = value;
          if (m_styles != null)
          {
            m_styles.StyleChanged += this.OnStyleChanged;
            m_styles.Owner = this;
          }
          if (ParentChanged != null)
          {
            ParentChanged(this);
          }
        }
      }
    }
    public IStyleClass FreeStyle
    {
        get { return Styles; }
    }

    protected void OnStyleChanged(IStyleClass sender, Style style)
    {
      InvalidateAll();
    }

    public bool HasTemplate(string item)
    {
        if (Template == null)
        {
            return false;
        }
        else
        {
            return Template.GetTemplate(item) != null;
        }
    }

    #endregion
    /// <summary>
    /// The name can be stored alone, as XML loading does; setting Species later fills in name and
    /// template.
    /// </summary>
    protected string m_speciesname;
    protected GraphSpecies m_species;
    [XmlAttribute("Species")]
    public string SpeciesName
    {
      get
      {
        if(Species == null)
          return m_speciesname;
        else
          return Species.Name;
      }
      set
      {
        // Once a species is attached the name comes from it, so writing a separate name throws.
        if (m_species != null)
          throw new InvalidOperationException("cannot set speciesname, if species is set");
        m_speciesname = value;
        this.Template = null;
      }
    }
    [XmlIgnore]
    public GraphSpecies Species
    {
      get
      {
        return m_species;
      }
      set
      {
        m_species = value;
        if (m_species != null)
        {
          m_speciesname = m_species.Name;
          // The species' template becomes this object's template, used by the text and HasTemplate
          // lookups.
          this.Template = (ProviderTemplate)m_species.Template;
        }
        else
        {
          m_speciesname = null;
          this.Template = null;
        }
      }
    }

    #region IStyledObject Members
    /// <summary>
    /// GraphObject ist keine Komfortklasse, 
    /// d.h. dieses Objekt wird nur mit {FreeStyle} angesprochen
    /// </summary>
    /// <returns></returns>
    IEnumerable<IStyledObject> IStyledObject.GetChilds()
    {
      // Returns null, not an empty sequence, for children.
      return null;
    }
    IStyledObject IStyledObject.GetParent()
    {
        return m_species;
    }
    IStyleSheet IStyledObject.GetSheet()
  {
      return null;
  }
    /// <summary>
    /// Returns only the object's own styles, without the species fallback that Styles applies.
    /// </summary>
    IStyleClass IStyledObject.GetStyle()
    {
      return m_styles;
    }

    public event ObjectChangedHandler ParentChanged;
    public event ObjectChangedHandler SheetChanged; 
    #endregion
  }
}
