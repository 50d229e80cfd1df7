// Stand-ins for the WPF add-ons 011_ControlsApp names: System.Windows.Interactivity (Blend SDK
// behaviours), SharpVectors (SvgViewbox) and FontAwesome.WPF. Only the members called.
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace System.Windows.Interactivity
{
    public abstract class Behavior<T> : DependencyObject where T : DependencyObject
    {
        public T AssociatedObject { get; private set; }
        public void Attach(T obj) { AssociatedObject = obj; OnAttached(); }
        protected virtual void OnAttached() { }
    }
}
namespace SharpVectors.Runtime
{
    public class SvgDrawingCanvas : Canvas { public List<Drawing> DrawObjects { get; } = new List<Drawing>(); }
}
namespace SharpVectors.Converters
{
    public class SvgViewbox : Viewbox { protected virtual void OnSettingsChanged() { } }
}
namespace FontAwesome.WPF { public enum FontAwesomeIcon { None } }
