/*
 * Chooses how a histogram annotation is drawn. A context whose Type is CartesianGridLineAnnotation
 * gets ResultArtDescriptor, and every other context gets RangeDescriptor.
 */
using System;
using Telerik.Windows.Controls.ChartView;
using ControlsApp.Models;

namespace ControlsApp.Extensions
{
    public class CustomAnnotationsDescriptorSelector : ChartAnnotationDescriptorSelector
    {
        public ChartAnnotationDescriptor ResultArtDescriptor { get; set; }
        public ChartAnnotationDescriptor RangeDescriptor { get; set; }
        public override ChartAnnotationDescriptor SelectDescriptor(ChartAnnotationsProvider provider, object context)
        {
            // The stored Type is compared exactly, so a subclass of the grid-line annotation type
            // still gets RangeDescriptor.
            if((context as HistogramAnnotations).Type == typeof(CartesianGridLineAnnotation))
            {
                return ResultArtDescriptor;
            }

            return RangeDescriptor;
        }
    }
}
