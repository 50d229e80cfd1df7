// Stand-in for Telerik UI for WinForms (Telerik.WinControls core: elements, items, properties).
// Only the members the parts call; the controls are plain WinForms controls underneath.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    /// <summary>
    /// Elements here are property bags with no theme, layout or painting behind them; only Text and
    /// Visibility raise PropertyChanged, and Text turns null into "".
    /// </summary>
    public enum ElementVisibility { Visible, Hidden, Collapsed }
    public enum RadAutoSizeMode { Auto, FitToAvailableSize, WrapAroundChildren }
    public enum GradientStyles { Solid, Linear, Radial, Glass, OfficeGlass, OfficeGlassRect, Vista, Gel, Gel2, Glass2 }

    /// <summary>Key of a themable element property (BackColor, ForeColor, Font).</summary>
    public class RadProperty
    {
        public string Name { get; }
        public RadProperty(string name) { Name = name; }
    }

    public class RadElementTree
    {
        public Control Control { get; internal set; }
    }

    /// <summary>A visual element: in the stand-in a plain property bag that the owning control reads.</summary>
    public class RadElement : INotifyPropertyChanged
    {
        private string text = "";
        private ElementVisibility visibility;
        public event PropertyChangedEventHandler PropertyChanged;
        protected void Changed(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        public string Name { get; set; }
        public string Text { get => text; set { text = value ?? ""; Changed(nameof(Text)); } }
        public ElementVisibility Visibility { get => visibility; set { visibility = value; Changed(nameof(Visibility)); } }
        public Rectangle Bounds { get; set; }
        public Rectangle ControlBounds { get; set; }
        public string ToolTipText { get; set; }
        public bool StretchHorizontally { get; set; } = true;
        public bool StretchVertically { get; set; } = true;
        public RadAutoSizeMode AutoSizeMode { get; set; }
        public bool AutoSize { get; set; }
        public bool TextWrap { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Font Font { get; set; }
        public object Tag { get; set; }
        public RadElement Parent { get; set; }
        public RadElementTree ElementTree { get; set; } = new RadElementTree();
        /// <summary>
        /// Always true, whatever checkElementTree is; in Telerik the answer depends on the
        /// element's state.
        /// </summary>
        public bool IsInValidState(bool checkElementTree) => true;

        /// <summary>
        /// The state argument is ignored, so an override meant for one visual state sets the
        /// property outright; other properties are dropped.
        /// </summary>
        public void SetThemeValueOverride(RadProperty property, object value, string state)
        {
            if (property == VisualElement.BackColorProperty) BackColor = (Color)value;
            else if (property == VisualElement.ForeColorProperty) ForeColor = (Color)value;
            else if (property == VisualElement.FontProperty) Font = (Font)value;
        }

        /// <summary>
        /// Clears just these three to Color.Empty and null, rather than handing them back to the
        /// theme.
        /// </summary>
        public void ResetThemeValueOverrides() { BackColor = Color.Empty; ForeColor = Color.Empty; Font = null; }

        public T FindAncestor<T>() where T : RadElement
        {
            for (var p = Parent; p != null; p = p.Parent)
                if (p is T t) return t;
            return null;
        }
    }

    public class VisualElement : RadElement
    {
        public static readonly RadProperty BackColorProperty = new RadProperty("BackColor");
        public static readonly RadProperty ForeColorProperty = new RadProperty("ForeColor");
        public static readonly RadProperty FontProperty = new RadProperty("Font");
        public GradientStyles GradientStyle { get; set; }
        public bool DrawFill { get; set; }
        public bool DrawBorder { get; set; }
    }

    public class RadItem : VisualElement
    {
        public event EventHandler Click;
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>Outline of an element.</summary>
    public class ElementShape { }

    public class RoundRectShape : ElementShape
    {
        public RoundRectShape() { }
        public RoundRectShape(int radius) { Radius = radius; }
        public int Radius { get; set; } = 5;
    }

    public class RadItemCollection : List<RadItem>
    {
    }

    public class RootRadElement : RadElement
    {
        public System.Drawing.Size MinSize { get; set; }
        public System.Drawing.Size MaxSize { get; set; }
    }

    public static class TelerikHelper
    {
        public static bool IsDarkTheme(string themeName) => themeName != null && themeName.IndexOf("Dark", StringComparison.OrdinalIgnoreCase) >= 0;
    }

    public class ThemeResolutionService
    {
        public static string ApplicationThemeName { get; set; } = "";
    }
}
