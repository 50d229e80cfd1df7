/*
 * A WinForms control edits a risk given as a table of quantiles. The user imports level/value
 * pairs from an Excel range, types a level in percent, and toggles whether the risk is used in
 * simulation. Assigning FMR fills the controls from that object, and the handlers then write each
 * change straight back into it. UpdateChart draws the quantiles with value on the x axis and level
 * on the y axis, plus a marked sample point at the chosen level.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Data;
using System.Windows.Forms;
using System.Linq;
using Evdavik.Destiny;
using Evdavik.DropZone;
using Elements = Evdavik.Elements.Chart;
using Evdavik.Sim;
namespace norlebex.Assets
    {
  public class QuantilDefinedRisk : UserControl
  {
    Finanzmarktrisiko m_FMR;

    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Button ImportButton;
    private Evdavik.Elements.Chart.BaseChartControl chartControl;
    private System.Windows.Forms.Label label1;
    private Evdavik.BaseCtrl.PercentBox NiveauBox;
    private System.Windows.Forms.CheckBox UseInSimulation;
    private System.Windows.Forms.Label label2;
    internal System.Windows.Forms.ErrorProvider errorProvider1;

    public QuantilDefinedRisk()
    {
      InitializeComponent();
      // The FMR setter and the level handler cast Chart to LineChartWithSample to set Sample, so
      // that cast yields null if another chart type is put here.
      chartControl.Chart = new LineChartWithSample();
      chartControl.Chart.XAxis.includezero = false;
      chartControl.Chart.XAxis.Titel.Text = string.Empty;
      chartControl.Chart.YAxis.Titel.Text = string.Empty;
      chartControl.Chart.YAxis.topgap = 10;
      chartControl.Chart.YAxis.witharrow = false;
      chartControl.Chart.YAxis.numberformat = teldarel.common.currency.percentnodigit;
    }

    public Finanzmarktrisiko FMR
    {
      get { return m_FMR; }
      set
      {
        // A null value only clears the reference; the controls and chart keep showing the previous
        // risk.
        m_FMR = value;
        if (m_FMR != null)
        {
          UseInSimulation.Checked = m_FMR.UseInSimulation;
          NiveauBox.SetPercentValue(m_FMR.Niveau);
          if (m_FMR.Quantile != null)
            (chartControl.Chart as LineChartWithSample).Sample = new PointF((float)SchadensverteilungQuantilDefined.GetValue(FMR.Niveau, FMR.Quantile.Select( x => new Confidence(x.niveau, x.value)).ToArray()), (float)FMR.Niveau);
          UpdateChart();
        }
      }

    }

    private void ImportButton_Click(object sender, EventArgs e)
    {
      try
      {
        var table = new Evdavik.ExcImport.SelectExcelTable();
        // Column A holds the level in percent, column B the value.
        table.Range.Text = "A1:B200";
        if (table.ShowDialog() == DialogResult.OK)
        {
          object[,] Table = null;
	      Table = table.ImportedTable();
          var Quantile = new List<Quantil>();
          int i = 0;
          for (i = 0; i < Table.GetLength(0); i++)
          {
            // Rows where either cell is not a double, such as headers, blanks or text, are
            // skipped.
            if ((Table[i, 0] is double) && (Table[i, 1] is double))
            {
              // A row (95, 1000) becomes level 0.95 with value 1000.
              var q = new Quantil((double)Table[i, 0] / 100.0, (double)Table[i, 1], double.NaN);
              // Consecutive rows with equal values keep only the later one, so (0.5, 100) followed
              // by (0.6, 100) leaves only (0.6, 100).
              if (Quantile.Count > 0 && Quantile[Quantile.Count - 1].value == q.value)
                Quantile.RemoveAt(Quantile.Count - 1);
              Quantile.Add(q);
            }
          }
          // Haben zwei aufeinanderfolgende Abschnitte gleichen Niveauabstand und gleichen Wertquotienten, wird der mittlere Wert gestrichen
          double delta = Quantile[1].niveau - Quantile[0].niveau;
          // Fewer than two usable rows make the indexing throw, which ends in the catch below.
          double quotient = Quantile[1].value / Quantile[0].value;
          for (i = 2; i < Quantile.Count; i++)
          {
            double delta1 = Quantile[i].niveau - Quantile[i-1].niveau;
            double quotient1 = Quantile[i].value / Quantile[i - 1].value;
            // With levels 0.1, 0.2, 0.3 and values 100, 200, 400, both steps are 0.1 and both
            // quotients are 2, so the point at 0.2 is removed. The i-- then compares the next
            // point against the new neighbour.
            if (Math.Abs(delta1-delta) < 1e-8 && Math.Abs(quotient1-quotient) < 1e-15)
            {
              Quantile.RemoveAt(i - 1);
              i--;
            }
            else
            {
              delta = delta1;
              quotient = quotient1;
            }
          }
          // A table ending at (0.99, 5000) gets (1.0, 5000) appended, so the levels reach 1.
          if ( Math.Abs(Quantile.Last().niveau - 1.0) > 1e-8 )
            Quantile.Add(new Quantil(1.0, Quantile.Last().value, double.NaN));
          FMR.Quantile = Quantile.ToArray();
        }
        // This also runs when the dialog is cancelled. If FMR is unset, the assignment above
        // throws first.
        UpdateChart();
      }
      catch (Exception ex)
      {
        Evdavik.Central.Instance.Get<Evdavik.IErrorHandler>(Evdavik.Sole.ErrorHandler).ReportError(ex);
      }
    }

    protected void UpdateChart()
    {
      if (this.FMR == null)
        return;
      if (this.FMR.Quantile == null)
        return;
      Elements.LineChart linechart = this.chartControl.Chart as Elements.LineChart;
      if (linechart.RowCount == 0)
        linechart.AddRow(new Evdavik.Elements.Chart.LineChartRow());
      // The copy keeps the inserted zero point out of FMR.Quantile.
      List<Evdavik.DropZone.Quantil> Quantile = new List<Evdavik.DropZone.Quantil>(this.FMR.Quantile);
      // Prepending level 0 at the first value starts the curve on the x axis.
      if (Quantile[0].value != 0.0) // Zero Point darstellen
        Quantile.Insert(0, new Evdavik.DropZone.Quantil(0.0, Quantile[0].value, double.NaN));
      Elements.ChartRow row = linechart[0];
      // This drops the previous points before they are re-added.
      row.Length = 0;
      foreach (Evdavik.DropZone.Quantil q in Quantile)
        row.Add((float)q.value, (float)q.niveau,string.Empty);
      linechart.ScaleYAxis();
      linechart.ScaleXAxis();
      linechart.XAxis.ticklabels.Clear();
      // Without the positive step the tick loop would never end.
      if ( linechart.XAxis.majortick > 0 )
      {
        for (float x = linechart.XAxis.minvalue; x <= linechart.XAxis.maxvalue; x += linechart.XAxis.majortick)
          linechart.XAxis.ticklabels[x] = x.ToString();
      }
      this.chartControl.PerformLayout();
      this.chartControl.Invalidate();
    }

    private void UseInSimulation_CheckedChanged(object sender, EventArgs e)
    {
      if (this.FMR != null)
        this.FMR.UseInSimulation = this.UseInSimulation.Checked;
    }

    private void NiveauBox_ValueValidated(double newvalue)
    {
      if (this.FMR != null)
        {
          // The box gives percent, stored as a fraction, so 99.5 becomes 0.995.
          FMR.Niveau = newvalue / 100.0;
          if (FMR.Quantile != null)
            (chartControl.Chart as LineChartWithSample).Sample = new PointF((float)SchadensverteilungQuantilDefined.GetValue(FMR.Niveau, FMR.Quantile.Select(x => new Confidence(x.niveau, x.value)).ToArray()), (float)FMR.Niveau);
          UpdateChart();
        }
    }

    protected override void Dispose(bool disposing)
    {
      // errorProvider1 was created with components and is disposed with it.
      if (disposing && components != null)
        components.Dispose();
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      this.ImportButton = new System.Windows.Forms.Button();
      this.chartControl = new Evdavik.Elements.Chart.BaseChartControl();
      this.label1 = new System.Windows.Forms.Label();
      this.NiveauBox = new Evdavik.BaseCtrl.PercentBox();
      this.UseInSimulation = new System.Windows.Forms.CheckBox();
      this.label2 = new System.Windows.Forms.Label();
      this.SuspendLayout();
      this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
      ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
      // 
      // errorProvider1
      // 
      this.errorProvider1.ContainerControl = this;
      // 
      // ImportButton
      // 
      this.ImportButton.Location = new System.Drawing.Point(24, 13);
      this.ImportButton.Name = "ImportButton";
      this.ImportButton.Size = new System.Drawing.Size(75, 23);
      this.ImportButton.TabIndex = 0;
      this.ImportButton.Text = "Importieren";
      this.ImportButton.UseVisualStyleBackColor = true;
      this.ImportButton.Click += new System.EventHandler(this.ImportButton_Click);
      // 
      // chartControl
      // 
      this.chartControl.ChartBackground = System.Drawing.Color.Empty;
      this.chartControl.Charttype = Evdavik.Elements.Chart.BaseChartControl.Charttypes.LineChart;
      this.chartControl.Location = new System.Drawing.Point(24, 59);
      this.chartControl.Name = "chartControl";
      this.chartControl.Size = new System.Drawing.Size(457, 239);
      this.chartControl.TabIndex = 21;
      this.chartControl.Text = "baseChartControl1";
      this.chartControl.Titel = new Evdavik.Elements.Chart.TitelDef(((string)(null)), new System.Drawing.Font("Arial", 12F));
      this.chartControl.XAxis = new Evdavik.Elements.Chart.XAxisDef(0F, 0F, 0F, 0F, 0F, true, false, false, false, true, true, false, teldarel.common.currency.general, new Evdavik.Elements.Chart.TitelDef("X", new System.Drawing.Font("Arial", 12F)));
      this.chartControl.YAxis = new Evdavik.Elements.Chart.YAxisDef(0F, 0F, 0F, 0F, 0F, true, false, false, false, true, true, false, teldarel.common.currency.general, new Evdavik.Elements.Chart.TitelDef("Y", new System.Drawing.Font("Arial", 12F)));
      // 
      // label1
      // 
      this.label1.AutoSize = true;
      this.label1.Location = new System.Drawing.Point(126, 18);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(86, 13);
      this.label1.TabIndex = 22;
      this.label1.Text = "Niveau abtragen";
      // 
      // NiveauBox
      // 
      this.NiveauBox.ErrorProvider = this.errorProvider1;
      this.NiveauBox.Location = new System.Drawing.Point(212, 14);
      this.NiveauBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
      this.NiveauBox.MaxValue = double.MaxValue;
      this.NiveauBox.MinValue = double.MinValue;
      this.NiveauBox.Name = "NiveauBox";
      this.NiveauBox.Size = new System.Drawing.Size(60, 20);
      this.NiveauBox.TabIndex = 23;
      this.NiveauBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      this.NiveauBox.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.NiveauBox_ValueValidated);
      // 
      // UseInSimulation
      // 
      this.UseInSimulation.AutoSize = true;
      this.UseInSimulation.Location = new System.Drawing.Point(362, 20);
      this.UseInSimulation.Name = "UseInSimulation";
      this.UseInSimulation.Size = new System.Drawing.Size(164, 17);
      this.UseInSimulation.TabIndex = 24;
      this.UseInSimulation.Text = "In Simulation berücksichtigen";
      this.UseInSimulation.UseVisualStyleBackColor = true;
      this.UseInSimulation.CheckedChanged += new System.EventHandler(this.UseInSimulation_CheckedChanged);
      // 
      // label2
      // 
      this.label2.AutoSize = true;
      this.label2.Location = new System.Drawing.Point(281, 18);
      this.label2.Name = "label2";
      this.label2.Size = new System.Drawing.Size(15, 13);
      this.label2.TabIndex = 25;
      this.label2.Text = "%";
      // 
      // QuantilDefinedRisk
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.label2);
      this.Controls.Add(this.UseInSimulation);
      this.Controls.Add(this.NiveauBox);
      this.Controls.Add(this.label1);
      this.Controls.Add(this.chartControl);
      this.Controls.Add(this.ImportButton);
      this.Name = "QuantilDefinedRisk";
      this.Size = new System.Drawing.Size(584, 301);
      ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }
  }
}
