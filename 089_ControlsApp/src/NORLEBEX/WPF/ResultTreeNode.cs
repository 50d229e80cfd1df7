/*
 * Registers tree nodes, each tagged with a Node attribute id and caption, that each host one
 * control and feed it a DocEnvironment built from the node's document. Each node creates its
 * control lazily in control() and keeps it in m_form. Most ToForm overrides call SetData on m_form
 * directly, so control() must have run first. ToForm builds a fresh environment with
 * DocEnvironmentService.Create on every call, which throws when m_document is null. Only
 * SensitivityAnalysisNode checks for that case.
 */
using Evdavik.Framework.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using System.Windows.Forms;


namespace NORLEBEX.WPF
{
    /// <summary>
    /// Knoten, der die Ergebnisse als Jahresabschluss anzeigt - Wrapper des WPF-usercontrols PositionsDataUC.
    /// </summary>
    [Node("WPFFindingsJA", "Simulationsergebnisse als JA (WPF)")]
    public class ResultTreeNode : FormNode
    {
        public ResultTreeNode() : base()
        {
            // Text is the caption assigned to the node instance, separate from the attribute's
            // caption.
            base.Text = "Ergebnisse als Jahresabschluss";
        }

        private ControlsApp.WinFormsIntegration.PositionsData.PositionsDataUC m_form;

        /// <summary>
        /// The first call creates the control and later calls return the same instance, so state
        /// held in the control survives repeated refreshes.
        /// </summary>
        public override Control control()
        {
            return m_form ?? (m_form = new ControlsApp.WinFormsIntegration.PositionsData.PositionsDataUC());
        }

        public override void ToForm()
        {
            // A new environment is built on every refresh, so the control always receives current
            // document data rather than a cached copy.
            var data = ControlsApp.WinFormsIntegration.DocEnvironmentService.Create(m_document);
            m_form.SetData(data);
            // The base call runs only after the control has its data.
            base.ToForm();
        }
    }

    [Node("WPFChartSettings", "ChartSettings (WPF)")]
    public class ChartSettingsNode : FormNode
    {
        public ChartSettingsNode() : base()
        {
            base.Text = "Chart Settings";
        }

        private SampleControlsApp.ChartSettings.ChartSettingsControl m_form;

        public override Control control()
        {
            // The control is created once and reused, like the other nodes' controls.
            return m_form ?? (m_form = new SampleControlsApp.ChartSettings.ChartSettingsControl());
        }

        public override void ToForm()
        {
            var data = ControlsApp.WinFormsIntegration.DocEnvironmentService.Create(m_document); 
            base.ToForm();
        }
    }

    [Node("WPFFindings", "Simulationsergebnisse (WPF)")]
    public class ResultListNode : FormNode
    {
        public ResultListNode() : base()
        {
            base.Text = "Ergebnisse";
        }

        private SampleControlsApp.FindingsData.FindingsDataUC m_form;

        public override Control control()
        {
            // Lazily created and reused across calls.
            return m_form ?? (m_form = new SampleControlsApp.FindingsData.FindingsDataUC());
        }

        public override void ToForm()
        {
            // Each refresh rebuilds the environment from m_document and passes it to the findings
            // control.
            var data = ControlsApp.WinFormsIntegration.DocEnvironmentService.Create(m_document);
            m_form.SetData(data);
            base.ToForm();
        }
    }

    [Node("WPFTrendcharts", "TrendCharts (WPF)")]
    public class TrendChartsNode : FormNode
    {
        public TrendChartsNode() : base()
        {
            base.Text = "TrendCharts";
        }

        private SampleControlsApp.TrendCharts.TrendChartsControl m_form;

        public override Control control()
        {
            return m_form ?? (m_form = new SampleControlsApp.TrendCharts.TrendChartsControl());
        }

        public override void ToForm()
        {
            var data = ControlsApp.WinFormsIntegration.DocEnvironmentService.Create(m_document);
            // Replaces whatever alternatives came from the findings with a single alternative
            // numbered 0 and yearly periodicity, so this control never sees the document's own
            // alternatives.
            data.sampleDoc.Alternatives = new Evdavik.Sim.AlternativeDefinitions()
            {
                Definitions = new Evdavik.Sim.AlternativeDefinition[]
                {
                    new Evdavik.Sim.AlternativeDefinition
                    {
                        Nr = 0,
                        Label = "Ohne Massnahmen",
                        Periodicity = Evdavik.Framework.Snapshot.MonthlyTimeSpan.Year,
                    }
                }
            };
            // SetData receives the environment with the replaced alternatives.
            m_form.SetData(data);
            base.ToForm();
        }
    }

    [Node("WPFSensitivity", "Sensitivitätsanalyse (WPF)")]
    public class SensitivityAnalysisNode : FormNode
    {
        public SensitivityAnalysisNode() : base()
        {
            base.Text = "Sensitivitäts-Analyse";
        }

        private SampleControlsApp.SensitivityAnalysis.SensitivityAnalysisControl m_form;

        public override Control control()
        {
            return m_form ?? (m_form = new SampleControlsApp.SensitivityAnalysis.SensitivityAnalysisControl());
        }

        public override void ToForm()
        {
            // Returning here skips both Create, which would throw on a null document, and
            // base.ToForm.
            if (m_document == null)
                return;
            var data = ControlsApp.WinFormsIntegration.DocEnvironmentService.Create(m_document);
            m_form.SetData(data);
            base.ToForm();
        }
    }

    [Node("WPFHistogramCompare", "Histogram Compare (WPF)")]
    public class HistogramCompareNode : FormNode
    {
        public HistogramCompareNode() : base()
        {
            base.Text = "Histogram-Compare";
        }

        private SampleControlsApp.Histogram.HistogramCompareUC m_form;

        public override Control control()
        {
            return m_form ?? (m_form = new SampleControlsApp.Histogram.HistogramCompareUC());
        }

        public override void ToForm()
        {
            // Same order as the other nodes: build the environment, hand it to the control, then
            // call the base.
            var data = ControlsApp.WinFormsIntegration.DocEnvironmentService.Create(m_document);
            m_form.SetData(data);
            base.ToForm();
        }
    }

    [Node("WPFRangeCompare", "Bandbreitenvergleich (WPF)")]
    public class RangeCompareNode : FormNode
    {
        public RangeCompareNode() : base()
        {
            base.Text = "RangeCompare";
        }

        private SampleControlsApp.RangeCompare.RangeCompareUC m_form;

        public override Control control()
        {
            return m_form ?? (m_form = new SampleControlsApp.RangeCompare.RangeCompareUC());
        }

        public override void ToForm()
        {
            // A fresh environment on each call, passed to the range comparison control before the
            // base refresh.
            var data = ControlsApp.WinFormsIntegration.DocEnvironmentService.Create(m_document);
            m_form.SetData(data);
            base.ToForm();
        }
    }

}
