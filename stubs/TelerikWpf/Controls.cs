// Stand-in for Telerik UI for WPF (Telerik.Windows.Controls): plain WPF controls with the Telerik
// names and the members 011_ControlsApp calls. No Telerik look, no licence.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Media;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.ChartView")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.Legend")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Pivot.Core")]

namespace Telerik.Windows { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Controls.TreeView { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Controls.GridView { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Controls.DiagramUI { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Controls.ConversationalUI { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Controls.ChartView.Axes.CartesianAxis { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Documents.Spreadsheet.Model { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Documents.Fixed.Model.Fonts { internal static class NamespaceMarker { } }

namespace Telerik.Windows.Controls
{
    public class RadRoutedEventArgs : RoutedEventArgs { }
    public delegate void RadRoutedEventHandler(object sender, RadRoutedEventArgs e);

    public class Theme { }
    public class Windows11Theme : Theme { }
    /// <summary>
    /// ApplicationTheme only stores the value here, while Telerik's StyleManager applies the theme
    /// to its controls.
    /// </summary>
    public static class StyleManager { public static Theme ApplicationTheme { get; set; } }

    /// <summary>Combo box with multiple selection (SelectedItems), as the Telerik one.</summary>
    public class RadComboBox : ComboBox
    {
        /// <summary>
        /// This list is kept apart from the ComboBox's own selection, so SelectAll changes nothing
        /// that is shown, unlike Telerik's SelectedItems.
        /// </summary>
        public IList SelectedItems { get; } = new ObservableCollection<object>();
        public void SelectAll() { SelectedItems.Clear(); foreach (var i in Items) SelectedItems.Add(i); }
        public void UnselectAll() => SelectedItems.Clear();
    }
    public class RadComboBoxItem : ComboBoxItem { }
    public class RadButton : Button { }
    public class RadHyperlinkButton : Button { }
    public class RadToggleSwitchButton : ToggleButton { }

    public class RadExpander : HeaderedContentControl
    {
        public ExpandDirection ExpandDirection { get; set; }
        bool m_expanded;
        /// <summary>
        /// This is a plain property, so collapsing hides no content and XAML cannot bind to it,
        /// unlike Telerik's dependency property.
        /// </summary>
        public bool IsExpanded
        {
            get => m_expanded;
            set { if (m_expanded == value) return; m_expanded = value; (value ? Expanded : Collapsed)?.Invoke(this, new RadRoutedEventArgs()); }
        }
        public event RadRoutedEventHandler Expanded, Collapsed;
    }

    public class GridViewColumn
    {
        public object Header { get; set; }
        public bool IsVisible { get; set; } = true;
        public TextAlignment TextAlignment { get; set; }
    }
    public class RadTreeListView : ItemsControl
    {
        public ObservableCollection<GridViewColumn> Columns { get; } = new ObservableCollection<GridViewColumn>();
        public event EventHandler<EventArgs> DataLoaded;
        /// <summary>
        /// DataLoaded is raised on every change of Items, for example three times for three single
        /// adds, while Telerik raises it once loading ends.
        /// </summary>
        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e) { base.OnItemsChanged(e); DataLoaded?.Invoke(this, EventArgs.Empty); }
    }
    public class RadTreeView : ItemsControl { }
    public class RadTreeViewItem : HeaderedItemsControl { public bool IsExpanded { get; set; } public bool IsSelected { get; set; } public object Item => DataContext; }

    public static class ParentOfTypeExtensions
    {
        /// <summary>First visual (else logical) ancestor of type T.</summary>
        public static T ParentOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            for (var p = Parent(element); p != null; p = Parent(p))
                if (p is T t) return t;
            return null;
        }
        static DependencyObject Parent(DependencyObject d) =>
            (d is Visual ? VisualTreeHelper.GetParent(d) : null) ?? LogicalTreeHelper.GetParent(d);
    }

    public static class CollectionExtensions
    {
        public static void AddRange(this IList list, IEnumerable items) { foreach (var i in items) list.Add(i); }
    }
}

namespace Telerik.Windows.Controls.Legend
{
    public class LegendItem
    {
        public string Title { get; set; }
        public Brush MarkerFill { get; set; }
        public Geometry MarkerGeometry { get; set; }
    }
    public class LegendItemCollection : ObservableCollection<LegendItem> { }
}
