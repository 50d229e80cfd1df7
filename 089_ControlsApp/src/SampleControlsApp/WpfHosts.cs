// WinForms user controls the seven WPF nodes create: each hosts one WPF view of 011_ControlsApp in
// an ElementHost and gives it its view model over the document environment (SetData).
using System;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using ControlsApp.UserControls;
using ControlsApp.ViewModel;
using SimBuisnessLayer;

namespace SampleControlsApp
{
    /// <summary>Hosts a WPF view; SetData sets its DataContext to the view model made from the environment.</summary>
    public class WpfHostControl<TView> : UserControl where TView : System.Windows.FrameworkElement, new()
    {
        readonly Func<DocEnvironment, object> m_viewModel;
        public WpfHostControl(Func<DocEnvironment, object> viewModel)
        {
            m_viewModel = viewModel;
            View = new TView();
            Controls.Add(new ElementHost { Dock = DockStyle.Fill, Child = View });
        }
        public TView View { get; }
        public void SetData(DocEnvironment data) => View.DataContext = m_viewModel(data);
    }
}

namespace SampleControlsApp.ChartSettings
{
    public class ChartSettingsControl : WpfHostControl<HistogramSettingsUserControl>
    { public ChartSettingsControl() : base(d => new HistogramSettingsViewModel(d)) { } }
}
namespace SampleControlsApp.FindingsData
{
    public class FindingsDataUC : WpfHostControl<PositionsDataUserControl>
    { public FindingsDataUC() : base(d => new FindingsDataViewModel(d)) { } }
}
namespace SampleControlsApp.TrendCharts
{
    public class TrendChartsControl : WpfHostControl<TrendChartsUserControl>
    { public TrendChartsControl() : base(d => new TrendChartsViewModel(d)) { } }
}
namespace SampleControlsApp.SensitivityAnalysis
{
    /// <summary>No sensitivity view exists in 011; the environment itself is the DataContext.</summary>
    public class SensitivityAnalysisControl : WpfHostControl<System.Windows.Controls.Grid>
    { public SensitivityAnalysisControl() : base(d => d) { } }
}
namespace SampleControlsApp.Histogram
{
    public class HistogramCompareUC : WpfHostControl<HistogramSettingsUserControl>
    { public HistogramCompareUC() : base(d => new HistogramCompareViewModel(d)) { } }
}
namespace SampleControlsApp.RangeCompare
{
    public class RangeCompareUC : WpfHostControl<RangeSettingsUserControl>
    { public RangeCompareUC() : base(d => new RangeCompareViewModel(d)) { } }
}
namespace ControlsApp.WinFormsIntegration.PositionsData
{
    public class PositionsDataUC : SampleControlsApp.WpfHostControl<PositionsDataUserControl>
    { public PositionsDataUC() : base(d => new FindingsDataViewModel(d)) { } }
}
