/*
 * Runs a risk simulation for one Risiko and shows the outcome in a group box: the EW and HSW
 * labels, and, outside Mono, a histogram chart. SetRisiko stores the risk and currency and
 * subscribes to change events on the risk and on its Schaden items. Each relevant change goes
 * through UpdateContent to Simulate, which reruns the whole simulation. Simulate writes the
 * figures into the labels and into the shared EwHsw object. On failure it shows the collected
 * console messages in the same labels instead. The label captions follow culture changes through
 * OnCultureChanged.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Linq;

using System.Windows.Forms.DataVisualization.Charting;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.Aggr.Charts;
using Evdavik.Basics;
using Evdavik.DropZone;
using Evdavik.Formatting;
using Evdavik.Framework;
using Evdavik.Services;
using Evdavik.Sim;

using teldarel;
using teldarel.common;
using teldarel.data;

namespace norlebex.Risiken
{
    public class MikroSimulationControl : UserControl, ICultureChanged
    {
        /// <summary>
        /// Formats every money value shown, both in the labels and on the chart axis; it must be
        /// set through SetRisiko before a non-null risk triggers a simulation.
        /// </summary>
        protected INumberConvertible<double> m_currency;
        protected Risiko m_risk;
        /// <summary>
        /// Starts true and is only changed by the two radio buttons; both are created disabled and
        /// hidden, so the histogram branch is the one that normally runs.
        /// </summary>
        protected bool m_histogramm;
        /// <summary>
        /// One instance for the control's lifetime, exposed through EWHSW, so subscribers to its
        /// PropertyChanged stay attached while each successful simulation copies new values into
        /// it.
        /// </summary>
        readonly EwHsw m_ewhsw;

        public EwHsw EWHSW
        {
            get { return m_ewhsw;}
        }

        public ICentralServiceProvider Services { get; set; } = Evdavik.Central.Instance;

        /// <summary>
        /// MS Chart is not implemented under Mono (Chart.BeginInit throws NotImplementedException): there the
        /// chart is neither built nor drawn, and the control shows the mean and the maximum loss only.
        /// </summary>
        static readonly bool Mono = Type.GetType("Mono.Runtime") != null;

        public MikroSimulationControl()
        {
		    InitializeComponent();
            ResourceCulture.Handle(this);
            m_histogramm=true;
            m_ewhsw = new EwHsw();
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            BackColor = Color.Transparent;
         }

    	public void OnCultureChanged() {
            var translator = Evdavik.Services._CentralServices.Translator(Services);

            BoxAggregation.Text = translator["BoxAggregation"];
            ChartHistogramm.Text = translator["BoxAggregation.Histogramm"];
            ChartSchema.Text = translator["BoxAggregation.Schema"];
            LMW.Text =          translator["BoxAggregation.MW"];
            LHSW.Text =         translator["BoxAggregation.HS"];
        }

        #region UI changes

        /// <summary>
        /// Both radio handlers derive the mode from ChartSchema alone, then rerun the simulation so
        /// the chart matches the choice at once.
        /// </summary>
        void ChartSchema_CheckedChanged(object sender,EventArgs e)
        {
            m_histogramm=!ChartSchema.Checked;
            UpdateContent ();
        }

        void ChartHistogramm_CheckedChanged(object sender,EventArgs e)
        {
            m_histogramm= !ChartSchema.Checked;
            UpdateContent ();
        }

        #endregion

        /// <summary>
        /// Detaches from the previous risk and its Schaden items before attaching to the new one,
        /// so edits to a risk no longer shown cannot trigger simulations; passing null only
        /// detaches. Subscriptions cover the Schaden items in schaeden at the time of the call.
        /// </summary>
        public void SetRisiko (Risiko Risiko, INumberConvertible<double> currency)
        {
            m_currency = currency;
            if(m_risk!=null) {
                foreach(Schaden s in m_risk.schaeden)
                {
                    s.PropertyChanged -= OnSchadenChanged;
                }

                m_risk.PropertyChanged-=m_risk_PropertyChanged;
            }

            m_risk = Risiko;
            if(m_risk!=null)
            {
                foreach(Schaden s in m_risk.schaeden)
                {
                    s.PropertyChanged += OnSchadenChanged;
                }
                m_risk.PropertyChanged+=m_risk_PropertyChanged;
            }

            UpdateContent();
        }

        void m_risk_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only changes to the damage list or to Handling rerun the simulation; other property
            // changes on the risk are ignored.
            if(e.PropertyName == "schaeden" || e.PropertyName == "Handling") { 
                UpdateContent();
            }
        }

        void m_risk_Sorted()
        {
            UpdateContent();
        }

        protected void OnSchadenChanged(Object sender, PropertyChangedEventArgs args) 
        {
            // A changed description does not affect the numbers, so it is the one Schaden property
            // that skips the costly rerun.
            if(args.PropertyName!="beschreibung") {
                UpdateContent();
            }
        }
    
        protected void UpdateContent ()
        {
            if(m_risk!=null) {
                Simulate();
            }
        }

        private void Simulate()
        {
            // Clears the old series, annotations and legends but keeps the chart areas, so
            // ChartAreas[0] used below is still the designer's "Default" area.
            if (!Mono)
            {
                chart1.Series.Clear();
                chart1.Annotations.Clear();
                chart1.Legends.Clear();
            }
            
            // Maximalschaden aktualisieren
            IRisikoOptions opt = Evdavik.Aggr.SimOptions.RisikoOptions();
            // Shows the translated caption followed by the level as a percent with at most one
            // decimal, e.g. hswniveau 0.995 gives "… 99.5%" and 0.99 gives "… 99%".
            LHSW.Text = string.Format("{1} {0:0.#%}", opt.hswniveau, Evdavik.Services._CentralServices.Translator(Services)["BoxAggregation.HS"]);
						
            Result result = null;
            MikroSimulation simu = new MikroSimulation(Evdavik.Central.Instance);

            // Replacing the simulation's console with this collector keeps messages raised during
            // the run in Lines, which the failure branch below displays.
            var outputCollector = new CollectPromptConsole(simu.Console);

            simu.Console = outputCollector;

            try { 
                result = simu.RiskSimulation(m_risk);
            }
            catch (Exception e)
            {
                // An exception is not rethrown: its message plus a translated warning become the
                // collector's lines, and result stays null.
                outputCollector.Prompt(e.Message, ConsoleCategory.Error);
                var translator = Evdavik.Services._CentralServices.Translator(Services);
                outputCollector.Prompt(translator["MsgBox.SimError"], ConsoleCategory.Warning);
            }
            if (result != null)
            {
                EWHSW ewhsw = simu.EW_HSW(m_risk, result);
                {
                    EW.Text  = m_currency.Format(ewhsw.EW, false);
                    HSW.Text = m_currency.Format(ewhsw.HSW, false);

                    m_ewhsw.EW = ewhsw.EW;
                    m_ewhsw.HSW = ewhsw.HSW;
                }


                if (m_histogramm && !Mono)
                {
                    var ca = chart1.ChartAreas[0];
                    ca.AxisY.LabelStyle.Enabled = true;
                    
                    histogram h = result.Histogram;
                    if (h != null)
                    {
                        int rest = h.TotalAbsolute;
                        // When zero samples were skipped, the counts cover fewer than all regular
                        // samples, so frequencies are recomputed against the full count on a
                        // cloned histogram. E.g. 1000 regular samples and a cluster with absolute
                        // 50 gives frequence 0.05.
                        if (h.skipzeros && rest < result.regularsamples) {
                            h = h.Clone();
                            double total = result.regularsamples;
                            foreach (var cluster in h.cluster) { 
                                cluster.frequence = cluster.absolute / total;
                            }
                        }

                        DistributionChartFormatter ntchart = new DistributionChartFormatter(chart1, new CurrencyFormatter(m_currency));
                        ntchart.BorderAndFrame();
                        ntchart.Axis(ca);
                        ca.AxisX.LabelStyle.Format = "currency";

                        var ndk = Evdavik.Services._Framework.NiveausRequested(Services);
                        ntchart.AddSeries("S1", result, h, m_currency, double.NaN, ndk["Cockpit"], ndk["Secondary"]);
                    }
                }
            }
            else 
            {
                // Without a result, the labels first clear; if messages were collected, the first
                // goes to EW and the rest, comma-joined, to HSW.
                EW.Text = string.Empty;
                HSW.Text = string.Empty;
                if (!outputCollector.IsEmpty) { 
                    EW.Text = outputCollector.Lines.First();
                    HSW.Text = string.Join(",",outputCollector.Lines.Skip(1));
                }
            }

            if (Mono) return;
            // The axes are rescaled after the new series is added and the chart is repainted;
            // under Mono there is no chart to touch.
            chart1.ChartAreas[0].RecalculateAxesScale();
            chart1.Invalidate();
        }

        protected override void Dispose( bool disposing )
	    {
		    if( disposing )
		    {
			    // Detaches all event handlers from the current risk; with a null risk
			    // UpdateContent does nothing, so no simulation runs during disposal.
			    SetRisiko(null, m_currency);
			    if(components != null)
			    {
				    components.Dispose();
			    }
		    }
		    base.Dispose( disposing );
	    }

		#region Vom Designer generierter Code
	    /// <summary>
	    /// Designer layout; every use of chart1 beyond its construction is guarded by the Mono
	    /// flag, so there the chart is never initialised or added to the box.
	    /// </summary>
	    private void InitializeComponent()
        {
            System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea1 = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
            System.Windows.Forms.DataVisualization.Charting.Legend legend1 = new System.Windows.Forms.DataVisualization.Charting.Legend();
            System.Windows.Forms.DataVisualization.Charting.Series series1 = new System.Windows.Forms.DataVisualization.Charting.Series();
            this.BoxAggregation = new System.Windows.Forms.GroupBox();
            this.chart1 = new System.Windows.Forms.DataVisualization.Charting.Chart();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.ChartSchema = new System.Windows.Forms.RadioButton();
            this.ChartHistogramm = new System.Windows.Forms.RadioButton();
            this.EW = new System.Windows.Forms.Label();
            this.HSW = new System.Windows.Forms.Label();
            this.LMW = new System.Windows.Forms.Label();
            this.LHSW = new System.Windows.Forms.Label();
            this.BoxAggregation.SuspendLayout();
            if (!Mono) ((System.ComponentModel.ISupportInitialize)(this.chart1)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // BoxAggregation
            // 
            this.BoxAggregation.AutoSize = true;
            this.BoxAggregation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            if (!Mono) this.BoxAggregation.Controls.Add(this.chart1);
            this.BoxAggregation.Controls.Add(this.tableLayoutPanel1);
            this.BoxAggregation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BoxAggregation.Location = new System.Drawing.Point(0, 0);
            this.BoxAggregation.Name = "BoxAggregation";
            this.BoxAggregation.Size = new System.Drawing.Size(420, 255);
            this.BoxAggregation.TabIndex = 1;
            this.BoxAggregation.TabStop = false;
            this.BoxAggregation.Text = "Aggregierte Schäden";
            // 
            // chart1
            // 
            if (!Mono) {
            this.chart1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.chart1.BackColor = System.Drawing.Color.Beige;
            chartArea1.AxisX.LabelStyle.Format = "N0";
            chartArea1.Name = "Default";
            this.chart1.ChartAreas.Add(chartArea1);
            legend1.Name = "Legend1";
            this.chart1.Legends.Add(legend1);
            this.chart1.Location = new System.Drawing.Point(11, 74);
            this.chart1.Name = "chart1";
            series1.ChartArea = "Default";
            series1.Legend = "Legend1";
            series1.Name = "Series1";
            this.chart1.Series.Add(series1);
            this.chart1.Size = new System.Drawing.Size(406, 178);
            this.chart1.SuppressExceptions = true;
            this.chart1.TabIndex = 8;
            this.chart1.Text = "chart1";
            }
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.ChartSchema, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.ChartHistogramm, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.EW, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.HSW, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.LMW, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.LHSW, 1, 1);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(9, 19);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(255, 46);
            this.tableLayoutPanel1.TabIndex = 7;
            // 
            // ChartSchema
            // 
            this.ChartSchema.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.ChartSchema.AutoSize = true;
            this.ChartSchema.Enabled = false;
            this.ChartSchema.Location = new System.Drawing.Point(3, 3);
            this.ChartSchema.Name = "ChartSchema";
            this.ChartSchema.Size = new System.Drawing.Size(148, 17);
            this.ChartSchema.TabIndex = 5;
            this.ChartSchema.Text = "Schematische Darstellung";
            this.ChartSchema.Visible = false;
            this.ChartSchema.CheckedChanged += new System.EventHandler(this.ChartSchema_CheckedChanged);
            // 
            // ChartHistogramm
            // 
            this.ChartHistogramm.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.ChartHistogramm.AutoSize = true;
            this.ChartHistogramm.Enabled = false;
            this.ChartHistogramm.Location = new System.Drawing.Point(3, 26);
            this.ChartHistogramm.Name = "ChartHistogramm";
            this.ChartHistogramm.Size = new System.Drawing.Size(80, 17);
            this.ChartHistogramm.TabIndex = 6;
            this.ChartHistogramm.Text = "Histogramm";
            this.ChartHistogramm.Visible = false;
            this.ChartHistogramm.CheckedChanged += new System.EventHandler(this.ChartHistogramm_CheckedChanged);
            // 
            // EW
            // 
            this.EW.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left));
            this.EW.AutoSize = true;
            this.EW.Location = new System.Drawing.Point(252, 5);
            this.EW.Margin = new System.Windows.Forms.Padding(3);
            this.EW.Name = "EW";
            this.EW.Size = new System.Drawing.Size(0, 13);
            this.EW.TabIndex = 2;
            this.EW.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // HSW
            // 
            this.HSW.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left));
            this.HSW.AutoSize = true;
            this.HSW.Location = new System.Drawing.Point(252, 28);
            this.HSW.Margin = new System.Windows.Forms.Padding(3);
            this.HSW.Name = "HSW";
            this.HSW.Size = new System.Drawing.Size(0, 13);
            this.HSW.TabIndex = 3;
            this.HSW.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // LMW
            // 
            this.LMW.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left));
            this.LMW.AutoSize = true;
            this.LMW.Location = new System.Drawing.Point(164, 5);
            this.LMW.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.LMW.Name = "LMW";
            this.LMW.Size = new System.Drawing.Size(52, 13);
            this.LMW.TabIndex = 0;
            this.LMW.Text = "Mittelwert";
            // 
            // LHSW
            // 
            this.LHSW.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left));
            this.LHSW.AutoSize = true;
            this.LHSW.Location = new System.Drawing.Point(164, 28);
            this.LHSW.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.LHSW.Name = "LHSW";
            this.LHSW.Size = new System.Drawing.Size(82, 13);
            this.LHSW.TabIndex = 1;
            this.LHSW.Text = "Höchstschaden";
            // 
            // MikroSimulationControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.BoxAggregation);
            this.Name = "MikroSimulationControl";
            this.Size = new System.Drawing.Size(420, 255);
            this.BoxAggregation.ResumeLayout(false);
            this.BoxAggregation.PerformLayout();
            if (!Mono) ((System.ComponentModel.ISupportInitialize)(this.chart1)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        private IContainer components;
        internal GroupBox BoxAggregation;
        internal RadioButton ChartHistogramm;
        internal RadioButton ChartSchema;
        internal Label HSW;
        internal Label EW;
        internal Label LHSW;
        internal Label LMW;
        private TableLayoutPanel tableLayoutPanel1;
        private Chart chart1;

		#endregion
    }
}
