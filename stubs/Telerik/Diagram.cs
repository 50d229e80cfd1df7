// Stand-in for Telerik UI for WinForms RadDiagram (Telerik.WinControls.UI, Telerik.Windows.Diagrams.Core)
// and the list-view visual items: a panel that draws shapes as boxes and connections as arrows.
// A shape dragged onto another shape is handed to the registered IDraggingService (CompleteDrag).
// A click selects an item (SelectionChanged); the settings pane (its pages) opens beside the selected item.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Telerik.Windows.Diagrams.Core;

namespace Telerik.Windows.Diagrams.Core
{
    /// <summary>
    /// The diagram is a scrolling Panel that paints shapes as rectangles and connections as
    /// straight lines. Releasing one shape over another only calls the registered IDraggingService.
    /// Unlike Telerik's RadDiagram, no shape moves, resizes or rotates while dragged.
    /// </summary>
    public struct Point
    {
        public Point(double x, double y) { X = x; Y = y; }
        public double X { get; set; }
        public double Y { get; set; }
    }

    public enum ConnectionType { Polyline, Bezier, Spline }
    public enum CapType { None, Arrow1, Arrow1Filled, Arrow2, Arrow2Filled, Arrow3, Arrow4, Arrow4Filled, Arrow5, Arrow5Filled, Arrow6, Arrow6Filled }

    public interface IDiagramItem { object Content { get; set; } }
    public interface IShape : IDiagramItem { Point Position { get; set; } string Text { get; set; } }
    public interface IConnection : IDiagramItem { IShape Source { get; set; } IShape Target { get; set; } }

    /// <summary>Decides what happens when a shape is dropped on another shape.</summary>
    public interface IDraggingService
    {
        void CompleteDrag(IShape source, IShape target);
    }

    /// <summary>Base of custom dragging services; by default a drop does nothing.</summary>
    public class DraggingService : IDraggingService
    {
        public DraggingService(Telerik.WinControls.UI.RadDiagramElement graph) { Graph = graph; }
        protected Telerik.WinControls.UI.RadDiagramElement Graph { get; }
        public virtual void CompleteDrag(IShape source, IShape target) { }
    }
}

namespace Telerik.WinControls.UI
{
    public class RadDiagramShapeElement : VisualElement
    {
        public Color BackColor2 { get; set; }
        public int NumberOfColors { get; set; } = 1;
    }

    public class RadDiagramShape : IShape
    {
        public string Text { get; set; } = "";
        public Telerik.Windows.Diagrams.Core.Point Position { get; set; }
        public Size Size { get; set; } = new Size(160, 40);
        public object Content { get; set; }
        public bool AllowDrop { get; set; }
        public bool IsManipulationAdornerVisible { get; set; }
        public Telerik.WinControls.ElementShape ElementShape { get; set; }
        public Color BackColor { get => DiagramShapeElement.BackColor; set => DiagramShapeElement.BackColor = value; }
        public RadDiagramShapeElement DiagramShapeElement { get; } = new RadDiagramShapeElement { BackColor = Color.LightSteelBlue, ForeColor = Color.Black };
        public RectangleF Bounds => new RectangleF((float)Position.X, (float)Position.Y, Size.Width, Size.Height);
    }

    public class RadDiagramConnection : IConnection
    {
        public IShape Source { get; set; }
        public IShape Target { get; set; }
        public object Content { get; set; }
        public string Text { get; set; }
        public ConnectionType ConnectionType { get; set; }
        public CapType SourceCapType { get; set; }
        public CapType TargetCapType { get; set; }
        public bool Route { get; set; }
        public string SourceConnectorPosition { get; set; }
        public string TargetConnectorPosition { get; set; }
        public bool IsRotationEnabled { get; set; }
    }

    public class DiagramItemsChangingEventArgs : CancelEventArgs
    {
        public DiagramItemsChangingEventArgs(NotifyCollectionChangedAction action, IList oldItems, IList newItems) { Action = action; OldItems = oldItems; NewItems = newItems; }
        public NotifyCollectionChangedAction Action { get; }
        public IList OldItems { get; }
        public IList NewItems { get; }
    }

    public class DiagramItemsChangedEventArgs : EventArgs
    {
        public DiagramItemsChangedEventArgs(NotifyCollectionChangedAction action, IList oldItems, IList newItems) { Action = action; OldItems = oldItems; NewItems = newItems; }
        public NotifyCollectionChangedAction Action { get; }
        public IList OldItems { get; }
        public IList NewItems { get; }
    }

    public class DiagramSettingsPane
    {
        public RadPageView RadPageView { get; } = new RadPageView();
        public RadPageViewPage RadPageViewPageHome { get; } = new RadPageViewPage("Home");
        public DiagramSettingsPane() { RadPageView.Pages.Add(RadPageViewPageHome); }
    }

    /// <summary>The diagram's items and their change events.</summary>
    public class RadDiagramElement : VisualElement
    {
        internal readonly List<IDiagramItem> items = new List<IDiagramItem>();
        public event EventHandler<DiagramItemsChangingEventArgs> ItemsChanging;
        public event EventHandler<DiagramItemsChangedEventArgs> ItemsChanged;
        public DiagramSettingsPane SettingsPane { get; } = new DiagramSettingsPane();
        public IEnumerable<RadDiagramShape> Shapes => items.OfType<RadDiagramShape>();
        public IEnumerable<RadDiagramConnection> Connections => items.OfType<RadDiagramConnection>();
        internal event Action Changed;
        private IDiagramItem m_selected;
        public event EventHandler SelectionChanged;
        public IDiagramItem SelectedItem
        {
            get => m_selected;
            set { if (value == m_selected) return; m_selected = value; SelectionChanged?.Invoke(this, EventArgs.Empty); }
        }

        internal void Add(IDiagramItem item)
        {
            var args = new DiagramItemsChangingEventArgs(NotifyCollectionChangedAction.Add, null, new[] { item });
            ItemsChanging?.Invoke(this, args);
            if (args.Cancel) return;
            items.Add(item);
            ItemsChanged?.Invoke(this, new DiagramItemsChangedEventArgs(NotifyCollectionChangedAction.Add, null, new[] { item }));
            Changed?.Invoke();
        }

        /// <summary>Removes the items (with the connections of removed shapes) unless a handler cancels; Clear can't be cancelled.</summary>
        internal void Remove(IList<IDiagramItem> remove, bool cancellable = true)
        {
            var all = remove.Concat(items.OfType<RadDiagramConnection>().Where(c => remove.Contains(c.Source) || remove.Contains(c.Target))).Distinct().ToList();
            var args = new DiagramItemsChangingEventArgs(NotifyCollectionChangedAction.Remove, all, null);
            if (cancellable) ItemsChanging?.Invoke(this, args);
            if (args.Cancel) return;
            foreach (var i in all) items.Remove(i);
            if (all.Contains(SelectedItem)) SelectedItem = null;
            ItemsChanged?.Invoke(this, new DiagramItemsChangedEventArgs(NotifyCollectionChangedAction.Remove, all, null));
            Changed?.Invoke();
        }
    }

    public class ServiceLocator
    {
        private readonly Dictionary<Type, object> m_services = new Dictionary<Type, object>();
        public void Register<T>(T service) => m_services[typeof(T)] = service;
        public T GetService<T>() where T : class => m_services.TryGetValue(typeof(T), out var s) ? s as T : null;
    }

    /// <summary>Draws shapes and connections, scrolled; Delete removes the selected item.</summary>
    public class RadDiagram : Panel, ISupportInitialize
    {
        private RadDiagramShape m_drag;
        private System.Drawing.Point m_dragStart;

        public RadDiagram()
        {
            DoubleBuffered = true; BackColor = Color.White; TabStop = true;
            DiagramElement.Changed += Invalidate;
            // the real diagram pans (IsPanEnabled): the stand-in scrolls to every item
            AutoScroll = true;
            DiagramElement.Changed += () => AutoScrollMinSize = new Size((int)Shapes.Select(s => s.Bounds.Right).DefaultIfEmpty().Max(), (int)Shapes.Select(s => s.Bounds.Bottom).DefaultIfEmpty().Max());
            // the settings pane opens at the selected item
            var pane = DiagramElement.SettingsPane.RadPageView;
            pane.Size = new Size(320, 240); pane.Visible = false; Controls.Add(pane);
            DiagramElement.SelectionChanged += (s, e) => { pane.Visible = DiagramElement.SelectedItem != null; Invalidate(); };
        }

        public RadDiagramElement DiagramElement { get; } = new RadDiagramElement();
        public ServiceLocator ServiceLocator { get; } = new ServiceLocator();
        public RootRadElement RootElement { get; } = new RootRadElement();
        /// <summary>
        /// None of these flags, nor ThemeName, is read anywhere in this stub, so panning, zooming,
        /// snapping, rotation, resizing and adorners never happen; in Telerik these properties
        /// switch those features.
        /// </summary>
        public bool IsPanEnabled { get; set; } = true;
        public bool IsZoomEnabled { get; set; } = true;
        public bool IsSnapToGridEnabled { get; set; }
        public bool IsSnapToItemsEnabled { get; set; }
        public bool IsRotationEnabled { get; set; }
        public bool IsManipulationAdornerVisible { get; set; }
        public bool IsResizingEnabled { get; set; }
        public bool IsBackgroundSurfaceVisible { get; set; }
        public string ThemeName { get; set; }
        public IEnumerable<RadDiagramShape> Shapes => DiagramElement.Shapes;
        public IEnumerable<RadDiagramConnection> Connections => DiagramElement.Connections;

        public void AddShape(RadDiagramShape shape) => DiagramElement.Add(shape);
        public void AddConnection(RadDiagramConnection connection) => DiagramElement.Add(connection);
        public void RemoveItem(IDiagramItem item) => DiagramElement.Remove(new[] { item });

        /// <summary>Removes every item, raising ItemsChanged once.</summary>
        public void Clear() => DiagramElement.Remove(DiagramElement.items.ToList(), false);

        /// <summary>
        /// Both are empty, so nothing is deferred between BeginInit and EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }

        private RadDiagramShape ShapeAt(System.Drawing.Point p) => Shapes.LastOrDefault(s => s.Bounds.Contains(p));
        private System.Drawing.Point Unscrolled(MouseEventArgs e) => new System.Drawing.Point(e.X - AutoScrollPosition.X, e.Y - AutoScrollPosition.Y);

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e); Focus();
            m_drag = ShapeAt(Unscrolled(e)); m_dragStart = e.Location;
            var pane = DiagramElement.SettingsPane.RadPageView;
            pane.Location = new System.Drawing.Point(Math.Max(0, Math.Min(e.X, Width - pane.Width)), Math.Max(0, Math.Min(e.Y + 10, Height - pane.Height)));
            DiagramElement.SelectedItem = (IDiagramItem)m_drag ?? Connections.FirstOrDefault(c => Near(c, Unscrolled(e)));
        }

        /// <summary>
        /// The dragged shape keeps its Position. Only a drop onto a different shape is reported; a
        /// drop on empty space or on the same shape does nothing.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            var target = ShapeAt(Unscrolled(e));
            if (m_drag != null && target != null && target != m_drag)
                ServiceLocator.GetService<IDraggingService>()?.CompleteDrag(m_drag, target);
            m_drag = null;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Delete && DiagramElement.SelectedItem is IDiagramItem item) RemoveItem(item);
        }

        private static PointF Center(IShape s) => s is RadDiagramShape d ? new PointF(d.Bounds.X + d.Bounds.Width / 2, d.Bounds.Y + d.Bounds.Height / 2) : PointF.Empty;

        /// <summary>
        /// Hit-tests the straight segment between the two shape centres, true within 5 px (squared
        /// distance under 25); Telerik instead hit-tests the routed, drawn path. For centres
        /// (100,20) and (300,20), a click at (200,23) gives t = 0.5 and distance² = 9, which counts
        /// as a hit.
        /// </summary>
        private static bool Near(RadDiagramConnection c, System.Drawing.Point p)
        {
            if (c.Source == null || c.Target == null) return false;
            PointF a = Center(c.Source), b = Center(c.Target);
            float dx = b.X - a.X, dy = b.Y - a.Y, len2 = dx * dx + dy * dy;
            float t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / len2));
            float x = a.X + t * dx - p.X, y = a.Y + t * dy - p.Y;
            return x * x + y * y < 25;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics; g.SmoothingMode = SmoothingMode.AntiAlias; g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
            // Every connection is a straight line between shape centres. ConnectionType, Route,
            // connector positions, SourceCapType and Text are ignored, and any TargetCapType other
            // than None draws the same arrow.
            foreach (var c in Connections.Where(c => c.Source != null && c.Target != null))
                using (var pen = new Pen(c == DiagramElement.SelectedItem ? Color.Red : Color.DimGray, 2) { CustomEndCap = c.TargetCapType == CapType.None ? null : new AdjustableArrowCap(4, 4) })
                    g.DrawLine(pen, Center(c.Source), Center(c.Target));
            // ElementShape, GradientStyle, BackColor2 and NumberOfColors are ignored. Every shape
            // is drawn as a flat rectangle, filled LightSteelBlue when its BackColor is empty.
            foreach (var s in Shapes)
            {
                var el = s.DiagramShapeElement;
                using (var b = new SolidBrush(el.BackColor.IsEmpty ? Color.LightSteelBlue : el.BackColor)) g.FillRectangle(b, s.Bounds);
                g.DrawRectangle(s == DiagramElement.SelectedItem ? Pens.Red : Pens.Gray, s.Bounds.X, s.Bounds.Y, s.Bounds.Width, s.Bounds.Height);
                TextRenderer.DrawText(g, s.Text, Font, Rectangle.Round(s.Bounds), el.ForeColor.IsEmpty ? ForeColor : el.ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
            }
        }
    }

    /// <summary>An element with an image and child elements, as used in custom list items.</summary>
    public class LightVisualElement : VisualElement
    {
        public Image Image { get; set; }
        public ContentAlignment TextAlignment { get; set; }
        public Size MinSize { get; set; }
        public Padding Margin { get; set; }
        public bool NotifyParentOnMouseInput { get; set; }
        public bool ShouldHandleMouseInput { get; set; } = true;
        public List<RadElement> Children { get; } = new List<RadElement>();
    }

    public class RadListViewElement : LightVisualElement { }

    /// <summary>A list-view item: its data fields by name; subclasses build children and sync them.</summary>
    public class SimpleListViewVisualItem : LightVisualElement
    {
        public SimpleListViewVisualItem() { CreateChildElements(); }
        public Dictionary<string, object> Data { get; } = new Dictionary<string, object>();
        protected virtual void CreateChildElements() { }
        protected virtual void SynchronizeProperties() { }
        public void Synchronize() => SynchronizeProperties();
        protected virtual Type ThemeEffectiveType => GetType();
    }

    /// <summary>
    /// This is a plain WinForms ListView, so it never creates or draws a SimpleListViewVisualItem
    /// or its children.
    /// </summary>
    public class RadListView : ListView
    {
        public string ThemeName { get; set; }
    }
}

namespace Telerik.WinControls.Layouts
{
    public class StackLayoutPanel : Telerik.WinControls.UI.LightVisualElement
    {
        public bool EqualChildrenWidth { get; set; }
    }
}

namespace Telerik.WinControls.UI.Diagrams { internal static class DiagramsNamespace { } }
namespace Telerik.WinControls.RadDiagramUILibrary.UI { internal static class DiagramUINamespace { } }
