/*
 * Edits a risk factor's formula and shows its simulated result. SetRF binds the selectable
 * variables to a hidden grid, attaches the factor, installs a single formula process and writes
 * the stored invariant formula into the text box in the current culture. The Test button converts
 * the typed text back to invariant form, stores it in the parameter set and calls UpdateChart.
 * UpdateChart compiles the formula and either lists its errors or pushes the factor's simulation
 * to the chart and grid lines. Factor property changes also reach UpdateChart, marshalled to the
 * UI thread, and a nesting counter holds it off until the outermost ResumeUpdate.
 */
using norlebex.Divers;
using norlebex.Risikofaktor;

using Evdavik.Aggr;
using Evdavik.Algebra;
using Evdavik.Basics;
using Evdavik.Services;
using Evdavik.TimeSeries;

using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace Evdavik.Risikofaktor
   {
   public class FormRFFormula : UserControl, ICultureChanged
      {
      protected RFGridLines m_controls;
      protected RFParameterSet m_paramset;
      RFProcessChain m_processes;
      Evdavik.TimeSeries.Risikofaktor m_faktor;
      protected Evdavik.TimeSeries.Risikofaktor Faktor
         {
         get { return m_faktor; }
         set {
            // The old factor is unhooked before the swap so a replaced factor no longer triggers
            // chart updates on this control.
            if (m_faktor != null) m_faktor.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(m_paramset_PropertyChanged);
            m_faktor = value;
            m_paramset = value.Parameter;
            if (m_faktor != null) m_faktor.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(m_paramset_PropertyChanged);
            }
         }
      public double Niveau { get; set; } = 0.95;
      // Mono has no MS Chart (NotImplementedException): there the form goes without its chart
      static readonly bool NoChart = Type.GetType("Mono.Runtime") != null;

      /// <summary>
      /// The chart is only configured when it exists; the grid lines, process chain and formatter
      /// are created in every case because UpdateChart and SetRF use them unconditionally.
      /// </summary>
      public FormRFFormula()
         {
         InitializeComponent();
         m_controls = new RFGridLines();
         m_processes = new RFProcessChain();
         m_cf = new RangeChartFormatter();
         if (!NoChart)
            {
            m_cf.Axis(chart1.ChartAreas[0]);
            chart1.ChartAreas[0].AxisY.LabelStyle.Format = "#,##0.###";
            chart1.Legends.Clear();
            chart1.Series.Clear();
            m_cf.CreateSeries(chart1, FormRFProcess.T, Color.Blue, false, 0.95, 0.99, DateTime.Now);
            }
         ResourceCulture.Handle(this);
         }

      public void OnCultureChanged()
         {
         Central.Instance.Translator();
         if (m_paramset != null) this.TranslatedFormula = (string)m_paramset["Formula", ParamType.String];
         }

      /// <summary>
      /// The factor may raise PropertyChanged off the UI thread, so the update is marshalled
      /// through Invoke before any control is touched.
      /// </summary>
      void m_paramset_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
         {
         if (InvokeRequired)
            {
            this.Invoke(new EmptyProc(UpdateChart));
            }
         else
            {
            UpdateChart();
            }
         }

      protected void QueueUpdateStart(object state)
         {
         // While m_set is true the chart and grid lines are left untouched.
         if ((m_faktor != null) && (!m_set))
            {
            if (!NoChart) m_cf.UpdateData(chart1, m_faktor.Sim);
            m_controls.SetSimResult(m_faktor.Sim);
            }
         }

      /// <summary>
      /// Nesting depth of SuspendUpdate calls. SetRF raises it to 1, so the UpdateChart inside
      /// SetProcess returns at once; its ResumeUpdate drops it to 0 and runs UpdateChart exactly
      /// once with the finished setup.
      /// </summary>
      int m_suspendupdate = 0;
      public void SuspendUpdate()
         {
         m_suspendupdate++;
         }

      public void ResumeUpdate()
         {
         m_suspendupdate--;
         if (m_suspendupdate == 0)
            UpdateChart();
         }

      protected void UpdateChart()
         {
         try
            {
            if (m_suspendupdate > 0)
               return;
            // The stored formula is in invariant form; it is compiled against the current variable
            // list, and only an error-free result reaches the chart.
            var exec = Translator.InvariantToExecutable((string)m_paramset["Formula", ParamType.String]);
            if (exec.HasErrors()) boxError.Text = string.Join("\r\n", exec.GetErrors());
            else
               {
               boxError.Text = string.Empty;
               QueueUpdateStart(null);
               }
            }
         catch (Exception ex)
            {
            Central.Instance.ErrorHandler().ReportError(ex);
            }
         }

      RangeChartFormatter m_cf;
      bool m_set = false;
      public void SetRF(TSWithDef def, Assortment tfs)
         {
         try
            {
            SuspendUpdate();
            // This must come before the formula is shown: the Translator property is rebuilt from
            // this list on every read.
            bindingSource1.DataSource = tfs.Select(x => new RFVarLabels(x.ID, x.Def.label)).ToList();
            Faktor = def.TimeSeries;
            RFName.Text = def.Def.label;

            SetProcess(new List<RFProcess>(new RFProcess[] { new RFFormulaProcess() }));
            // The factor's updates are locked while its process IDs and parameters change, and the
            // finally block releases the lock even if validation throws.
            Faktor.LockUpdate(true);
            try
               {
               Faktor.ProcessIDs = m_processes.Select(x => x.ID).ToArray();
               if (m_paramset != null) m_processes.Validate(m_paramset);
               m_set = true;
               this.TranslatedFormula = (string)m_paramset["Formula", ParamType.String];
               }
            finally
               {
               m_set = false;
               Faktor.LockUpdate(false);
               }
            m_controls.SetParamSet(m_paramset);
            }
         finally
            {
            ResumeUpdate();
            }
         }

      void SetProcess(IEnumerable<RFProcess> chain)
         {
         try
            {
            m_controls.Clear();
            m_processes.Replace(chain);
            UpdateChart();
            }
         catch (Exception ex)
            {
            Central.Instance.ErrorHandler().ReportError(ex);
            }
         }

      /// <summary>
      /// Built anew on each read from the bound variable list. Before SetRF the DataSource is still
      /// the Type set in InitializeComponent, so the cast yields null.
      /// </summary>
      Translator<double> Translator
         {
         get => RFFormulaProcess.Translator(bindingSource1.DataSource as IList<RFVarLabels>);
         }

      /// <summary>
      /// On success the out value is the invariant formula; on failure it carries the conversion's
      /// error text, which the caller shows instead.
      /// </summary>
      bool GetTranslatedFormula(out string result)
         {
         var conv = Translator.CurrentToInvariant(boxFormula.Text);
         if (!conv.HasErrors)
            {
            result = conv.ConvertedString;
            return true;
            }
         else
            {
            result = conv.ErrorText;
            return false;
            }
         }

      string TranslatedFormula
         {
         set => boxFormula.Text = Translator.InvariantToCurrent(value).ConvertedString;
         }

      private void button_test_click(object sender, EventArgs e)
         {
         try
            {
            this.Cursor = Cursors.WaitCursor;
            this.UseWaitCursor = true;

            // Temporary data is cleared before the formula is converted, so this runs even when
            // conversion then fails.
            Faktor.ClearTemp();
            string f;
            if (GetTranslatedFormula(out f))
               {
               m_paramset["Formula", ParamType.String] = f;
               }
            else
               {
               // A formula that does not convert leaves the parameter set unchanged; the finally
               // block still restores the cursor after this early return.
               boxError.Text = f;
               return;
               }
            UpdateChart();
            }
         catch (Exception ex)
            {
            Central.Instance.ErrorHandler().ReportError(ex);
            }
         finally
            {
            this.UseWaitCursor = false;
            this.Cursor = Cursors.Default;
            }
         }

      private delegate void EmptyProc();

      /// <summary>
      /// The PropertyChanged handler is removed here as well, so a factor that outlives the control
      /// no longer calls into it.
      /// </summary>
      protected override void Dispose(bool disposing)
         {
         if (disposing && (m_faktor != null))
            {
            m_faktor.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(m_paramset_PropertyChanged);
            }
         if (disposing && (components != null))
            {
            components.Dispose();
            }
         base.Dispose(disposing);
         }

      private System.ComponentModel.IContainer components;
      private Label RFName;
      private TableLayoutPanel tableLayoutPanel3;
      private Chart chart1;
      private TextBox boxFormula;
      private Label label1;
      private Button button1;
      private Panel panel1;
      private Label boxError;
      private DataGridView dataGridView1;
      private BindingSource bindingSource1;
      private DataGridViewTextBoxColumn labelDataGridViewTextBoxColumn;
      private DataGridViewTextBoxColumn idDataGridViewTextBoxColumn;
      private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
      private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;

      /// <summary>
      /// Chart parts are created in every case but only added to the chart and layout when a chart
      /// is available, so without one the chart column stays empty.
      /// </summary>
      private void InitializeComponent()
         {
         ChartArea chartArea1 = new ChartArea();
         Legend legend1 = new Legend();
         Series series1 = new Series();
         this.RFName = new Label();
         this.tableLayoutPanel3 = new TableLayoutPanel();
         this.chart1 = new Chart();
         this.label1 = new Label();
         this.panel1 = new Panel();
         this.dataGridView1 = new DataGridView();
         this.boxError = new Label();
         this.boxFormula = new TextBox();
         this.button1 = new Button();
         this.dataGridViewTextBoxColumn2 = new DataGridViewTextBoxColumn();
         this.dataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
         this.bindingSource1 = new BindingSource();
         this.tableLayoutPanel3.SuspendLayout();
         if (!NoChart) ((System.ComponentModel.ISupportInitialize)(this.chart1)).BeginInit();
         this.panel1.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).BeginInit();
         this.SuspendLayout();
         // 
         // RFName
         // 
         this.RFName.AutoSize = true;
         this.RFName.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
         this.RFName.Location = new Point(6, 6);
         this.RFName.Name = "RFName";
         this.RFName.Size = new Size(55, 13);
         this.RFName.TabIndex = 4;
         this.RFName.Text = "RFName";
         // 
         // tableLayoutPanel3
         // 
         this.tableLayoutPanel3.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
            | AnchorStyles.Left)
            | AnchorStyles.Right)));
         this.tableLayoutPanel3.ColumnCount = 3;
         this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle());
         this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
         this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle());
         if (!NoChart) this.tableLayoutPanel3.Controls.Add(this.chart1, 2, 0);
         this.tableLayoutPanel3.Controls.Add(this.label1, 0, 0);
         this.tableLayoutPanel3.Controls.Add(this.panel1, 1, 0);
         this.tableLayoutPanel3.Location = new Point(3, 28);
         this.tableLayoutPanel3.Name = "tableLayoutPanel3";
         this.tableLayoutPanel3.RowCount = 1;
         this.tableLayoutPanel3.RowStyles.Add(new RowStyle());
         this.tableLayoutPanel3.Size = new Size(647, 153);
         this.tableLayoutPanel3.TabIndex = 9;
         // 
         // chart1
         // 
         chartArea1.Name = "ChartArea1";
         if (!NoChart) this.chart1.ChartAreas.Add(chartArea1);
         legend1.Name = "Legend1";
         if (!NoChart) this.chart1.Legends.Add(legend1);
         this.chart1.Location = new Point(344, 3);
         this.chart1.Name = "chart1";
         series1.ChartArea = "ChartArea1";
         series1.Legend = "Legend1";
         series1.Name = "Series1";
         if (!NoChart) this.chart1.Series.Add(series1);
         this.chart1.Size = new Size(300, 144);
         this.chart1.TabIndex = 9;
         this.chart1.Text = "chart1";
         // 
         // label1
         // 
         this.label1.AutoSize = true;
         this.label1.Location = new Point(3, 0);
         this.label1.Name = "label1";
         this.label1.Size = new Size(38, 13);
         this.label1.TabIndex = 11;
         this.label1.Text = "Formel";
         // 
         // panel1
         // 
         this.panel1.Controls.Add(this.dataGridView1);
         this.panel1.Controls.Add(this.boxError);
         this.panel1.Controls.Add(this.boxFormula);
         this.panel1.Controls.Add(this.button1);
         this.panel1.Dock = DockStyle.Fill;
         this.panel1.Location = new Point(47, 3);
         this.panel1.Name = "panel1";
         this.panel1.Size = new Size(291, 160);
         this.panel1.TabIndex = 13;
         // 
         // dataGridView1
         // 
         this.dataGridView1.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
            | AnchorStyles.Left)
            | AnchorStyles.Right)));
         this.dataGridView1.AutoGenerateColumns = false;
         this.dataGridView1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
         this.dataGridView1.Columns.AddRange(new DataGridViewColumn[] {
            this.dataGridViewTextBoxColumn2,
            this.dataGridViewTextBoxColumn1});
         this.dataGridView1.DataSource = this.bindingSource1;
         this.dataGridView1.Location = new Point(3, 58);
         this.dataGridView1.Name = "dataGridView1";
         this.dataGridView1.ReadOnly = true;
         this.dataGridView1.RowHeadersVisible = false;
         this.dataGridView1.Size = new Size(285, 21);
         this.dataGridView1.TabIndex = 14;
         this.dataGridView1.Visible = false;
         // 
         // boxError
         // 
         this.boxError.AutoSize = true;
         this.boxError.Location = new Point(84, 34);
         this.boxError.Name = "boxError";
         this.boxError.Size = new Size(35, 13);
         this.boxError.TabIndex = 13;
         // 
         // boxFormula
         // 
         this.boxFormula.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
            | AnchorStyles.Right)));
         this.boxFormula.Location = new Point(3, 3);
         this.boxFormula.Name = "boxFormula";
         this.boxFormula.Size = new Size(285, 20);
         this.boxFormula.TabIndex = 10;
         // 
         // button1
         // 
         this.button1.Location = new Point(3, 29);
         this.button1.Name = "button1";
         this.button1.Size = new Size(75, 23);
         this.button1.TabIndex = 12;
         this.button1.Text = "Test";
         this.button1.UseVisualStyleBackColor = true;
         this.button1.Click += new System.EventHandler(this.button_test_click);
         // 
         // dataGridViewTextBoxColumn2
         // 
         this.dataGridViewTextBoxColumn2.DataPropertyName = "label";
         this.dataGridViewTextBoxColumn2.HeaderText = "Risikofaktor";
         this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
         this.dataGridViewTextBoxColumn2.ReadOnly = true;
         this.dataGridViewTextBoxColumn2.Width = 200;
         // 
         // dataGridViewTextBoxColumn1
         // 
         this.dataGridViewTextBoxColumn1.DataPropertyName = "id";
         this.dataGridViewTextBoxColumn1.HeaderText = "Variable";
         this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
         this.dataGridViewTextBoxColumn1.ReadOnly = true;
         this.dataGridViewTextBoxColumn1.Width = 200;
         // 
         // bindingSource1
         // 
         this.bindingSource1.DataSource = typeof(RFVarLabels);
         // 
         // FormRFFormula
         // 
         this.AutoScaleDimensions = new SizeF(6F, 13F);
         this.AutoScaleMode = AutoScaleMode.Font;
         this.Controls.Add(this.tableLayoutPanel3);
         this.Controls.Add(this.RFName);
         this.Name = "FormRFFormula";
         this.Size = new Size(653, 184);
         this.tableLayoutPanel3.ResumeLayout(false);
         this.tableLayoutPanel3.PerformLayout();
         if (!NoChart) ((System.ComponentModel.ISupportInitialize)(this.chart1)).EndInit();
         this.panel1.ResumeLayout(false);
         this.panel1.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).EndInit();
         this.ResumeLayout(false);
         this.PerformLayout();
         }

      }

   }
