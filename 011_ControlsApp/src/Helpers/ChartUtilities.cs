/*
 * An attached LabelDefinition property that forwards any value set on it to the target
 * annotation's own LabelDefinition. This lets a label definition be applied to an annotation
 * through the attached property.
 */
using System.Windows;
using Telerik.Windows.Controls.ChartView;

namespace ControlsApp.Helpers
{
    public class ChartUtilities
    {
        public static readonly DependencyProperty LabelDefinitionProperty =
            DependencyProperty.RegisterAttached("LabelDefinition", typeof(ChartAnnotationLabelDefinition), typeof(ChartUtilities),
                                                new PropertyMetadata(LabelPropertyChanged));

        public static ChartAnnotationLabelDefinition GetLabelDefinition(DependencyObject obj)
        {
            return (ChartAnnotationLabelDefinition)obj.GetValue(LabelDefinitionProperty);
        }

        public static void SetLabelDefinition(DependencyObject obj, ChartAnnotationLabelDefinition value)
        {
            obj.SetValue(LabelDefinitionProperty, value);
        }

        /// <summary>
        /// The target is cast to CartesianStrokedAnnotation, so this works only on that annotation
        /// type or its subclasses. A null value is passed through as it is.
        /// </summary>
        private static void LabelPropertyChanged(DependencyObject target, DependencyPropertyChangedEventArgs args)
        {
            ((CartesianStrokedAnnotation)target).LabelDefinition = (ChartAnnotationLabelDefinition)args.NewValue;
        }
    }
}
