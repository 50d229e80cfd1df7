/*
 * A non-generic list of Telerik ChartView axes that adds no members.
 */
using System.Collections.ObjectModel;
using Telerik.Windows.Controls.ChartView;

namespace ControlsApp.Extensions
{
    public class AxisCollection : Collection<Telerik.Windows.Controls.ChartView.Axis>
    {
    }
}
