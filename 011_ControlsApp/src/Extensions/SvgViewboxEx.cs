/*
 * An SVG view box whose shapes take their colors from two properties, Fill and Stroke. Each time
 * the SVG settings change, the base class rebuilds its drawing, and then every geometry in the
 * canvas is bound one way to these properties. Setting Fill or Stroke later therefore recolors the
 * image without reloading it.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using SharpVectors.Converters;
using SharpVectors.Runtime;

namespace ControlsApp.Extensions
{
    public class SvgViewboxEx : SvgViewbox
    {
        /// <summary>
        /// When no color is set, the defaults are a BlueViolet fill and a DarkViolet outline.
        /// </summary>
        public static readonly DependencyProperty FillProperty = DependencyProperty.Register("Fill", typeof(Brush), typeof(SvgViewboxEx), new PropertyMetadata(Brushes.BlueViolet));
        public static readonly DependencyProperty StrokeProperty = DependencyProperty.Register("Stroke", typeof(Brush), typeof(SvgViewboxEx), new PropertyMetadata(Brushes.DarkViolet));

        public Brush Fill
        {
            get { return (Brush)GetValue(FillProperty); }
            set { SetValue(FillProperty, value); }
        }

        public Brush Stroke
        {
            get { return (Brush)GetValue(StrokeProperty); }
            set { SetValue(StrokeProperty, value); }
        }

        protected override void OnSettingsChanged()
        {
            base.OnSettingsChanged();

            // Draw objects that are not a GeometryDrawing keep their own colors, and geometries
            // without a Pen get only the fill binding.
            var child = this.Child as SvgDrawingCanvas;
            foreach (var child2 in child.DrawObjects)
            {
                var geometry = child2 as GeometryDrawing;
                if (geometry != null)
                {

                    Binding binding = new Binding("Fill");
                    binding.Source = this;
                    binding.Mode = BindingMode.OneWay;
                    BindingOperations.SetBinding(geometry, GeometryDrawing.BrushProperty, binding);

                    if (geometry.Pen!=null)
                    {
                        Binding binding2 = new Binding("Stroke");
                        binding2.Source = this;
                        binding2.Mode = BindingMode.OneWay;
                        BindingOperations.SetBinding(geometry.Pen, Pen.BrushProperty, binding2);
                    }
                }
            }
        }
    }
}
