/*
 * Two bar chart variants that differ from BarChart only in their x-axis: one with block labels and
 * its own axis scaling, one with labels rotated to vertical.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Elements.Table;
using NavBase;
using Evdavik.Elements.Chart;
using EvdavikChart = Evdavik.Elements.Chart;
using EvdavikTable = Evdavik.Elements.Table;

namespace SYLETEC;

public class BarChartBlockLabel : BarChart
{
    public BarChartBlockLabel()
    {
        // new xaxis control without ticks and horizontal labels
        XAxis = new XAxisDefBlockLabels();
    }

    public override void ScaleXAxis()
    {

        // The axis runs from 0 to the number of entries in the first data series, one slot per
        // bar. Other series do not affect the range.
        XAxis.maxvalue = this[0].Length;
        XAxis.minvalue = 0f;
        XAxis.majortick = 0f;
        XAxis.topgap = 0;
        

    }

}
public class BarChartVertLabel : BarChart
{
    public BarChartVertLabel()
    {
        // new xaxis control with vertical labels
        XAxis = new XAxisDefVertLabels();

        (XAxis as XAxisDefVertLabels).angle = -90f;
    }
}
