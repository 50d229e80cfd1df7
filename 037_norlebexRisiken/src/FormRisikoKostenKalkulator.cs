/*
 * Shows and edits the inputs of a shared RisikoKostenKalkulator, and lays out one column of cost
 * figures for each insurance mix found in the simulation results. SetData must run first: it binds
 * the calculator, currency, insurances and results, sizes the grid of columns, then fills it
 * through UpdateTCR. Each input box writes its parsed value back into the calculator when it is
 * validated, and then recomputes every column. UpdateTCR and the validation handlers use m_rkk,
 * m_currency and m_versicherungen, which are set only in SetData.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.DropZone;
using Evdavik.Formatting;
using Evdavik.Framework;
using Evdavik.Services;
using Evdavik.Sim;

using teldarel.data;

namespace norlebex.Risiken
{
  public class FormRisikoKostenKalkulator : UserControl
  {
    RisikoKostenKalkulator m_rkk;
    Evdavik.Formatting.INumberConvertible<double> m_currency;
    Findings m_sim;
    /// <summary>
    /// One CColumn per mix. Entry i occupies table column i + 1, because column 0 holds the row
    /// captions.
    /// </summary>
    List<CColumn> m_list;
    Versicherungen m_versicherungen;

    private IContainer components;
    private TableLayoutPanel tableLayoutPanel1;
    public Label maxKR;
    public Label cur3;
    internal Label aktuelleVB;
    public DoubleBox RLZBox;
    private Label TCR2;
    private Label TCR3;
    private Label label3;
    private DoubleBox EKKBox;
    private Label cur1;
    private DoubleBox ArbeitsaufwandBox;
    private Label label9;
    private Label TCR1;
    private FlowLayoutPanel flowLayoutPanel1;
    private TableLayoutPanel tableLayoutPanel2;
    private Label label1;
    private Label label2;
    internal ErrorProvider errorProvider1;

    public FormRisikoKostenKalkulator()
    {
      InitializeComponent();
      m_list = new List<CColumn>();

      // Both rate boxes use a percent format. ArbeitsaufwandBox gets the currency format only in
      // SetData.
      this.EKKBox.NumberFormat = teldarel.common.currency.percentoneoptionaldigit;
      this.RLZBox.NumberFormat = teldarel.common.currency.percentoneoptionaldigit;
    }

    public void SetData(RisikoKostenKalkulator rkk, Findings sim,
      Evdavik.Formatting.INumberConvertible<double> currency, Versicherungen versicherungen)
    {
      m_rkk = rkk;
      m_currency = currency;
      this.cur1.Text = currency.unit();
      m_versicherungen = versicherungen;

      EKKBox.DoubleValue = rkk.EKK;
      RLZBox.DoubleValue = rkk.RLZ;
      ArbeitsaufwandBox.NumberFormat = m_currency;
      ArbeitsaufwandBox.DoubleValue = rkk.AufwandRiskmanagement;

      // Probes indices 0, 1, 2, … until a result is null. For example, results at 0 to 2 give
      // nColumns = 3. A null sim gives 0 columns, so every existing column is removed.
      int nColumns = 0;
      if (sim != null)
      {
        while (sim.Result["aoErgebnisVersicherbar", 0, nColumns] != null)
        {
          nColumns++;
        }
      }
      SetColumns(nColumns);

      // UpdateTCR reads m_sim, so m_sim is assigned before that call.
      m_sim = sim;
      UpdateTCR();
    }

    private void RLZBox_Validated(object sender, EventArgs e)
    {
      double newval;
      // If parsing fails, m_rkk keeps its previous value, but the table is still recomputed.
      if (RLZBox.GetDoubleValue(out newval))
        m_rkk.RLZ = newval;
      UpdateTCR();
    }

    private void EKKBox_Validated(object sender, EventArgs e)
    {
      double newval;
      if (EKKBox.GetDoubleValue(out newval))
        m_rkk.EKK = newval;
      UpdateTCR();
    }

    private void ArbeitsaufwandBox_Validated(object sender, EventArgs e)
    {
      double newval;
      if (ArbeitsaufwandBox.GetDoubleValue(out newval))
        m_rkk.AufwandRiskmanagement = newval;
      UpdateTCR();
    }


    /// <summary>
    /// Shrinking detaches and disposes the trailing columns but leaves ColumnCount and ColumnStyles
    /// as they were. Growing appends new columns and makes sure there are nColumns + 1 table
    /// columns with AutoSize styles.
    /// </summary>
    public void SetColumns(int nColumns)
    {
      if (nColumns < m_list.Count)
      {
        for (int i = nColumns; i < m_list.Count; i++)
        {
          m_list[i].Remove(this.tableLayoutPanel2);
        }
        m_list.RemoveRange(nColumns, m_list.Count - nColumns);
      }
      else if (nColumns > m_list.Count)
      {
        for (int i = m_list.Count; i < nColumns; i++)
        {
          m_list.Add(new CColumn());
          m_list[i].Insert(this.tableLayoutPanel2, i + 1);
        }
        tableLayoutPanel2.ColumnCount = nColumns + 1;
        while (tableLayoutPanel2.ColumnStyles.Count < nColumns + 1)
        {
          tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
        }
      }
    }

    private void UpdateTCR()
    {
      var niveausRequested = _Framework.NiveausRequested(Central.Instance);
      // The confidence level comes from the "cockpit" entry of the requested levels.
      double quantil = niveausRequested["cockpit"];

      for (int i = 0; i < m_list.Count; i++)
      {
        // Sums the premiums of the insurances that include mix i and have a positive coverage sum.
        double praemien = 0.0;
        foreach (teldarel.data.Versicherung v in m_versicherungen.items)
        {
          if (v.IsIndexInMix(i) && v.DeckungssummeSng > 0.0)
          {
            praemien += v.praemieSng;
          }
        }

        var result = m_sim?.Result["aoErgebnisVersicherbar", 0, i];
        if (result == null)
        {
          m_list[i].SetEmpty();
        }
        else
        {
          // Coverage capital is the negated quantile, clipped at zero. A quantile of -500 gives
          // 500, and a quantile of 200 gives 0.
          double DeckungsKapital = -Math.Min(0.0, result.Quantilwert(quantil));

          m_list[i].Deckungskapital.Text = m_currency.Format(DeckungsKapital, false);
          // The mean result is negated to give the expected net loss. A mean of -300 is passed and
          // displayed as 300.
          m_list[i].TCR.Text = m_currency.Format(m_rkk.TCR(praemien, -result.mw, DeckungsKapital), false);
          m_list[i].EKK.Text = m_currency.Format(m_rkk.EKKosten(DeckungsKapital), false);
          m_list[i].Praemien.Text = m_currency.Format(praemien, false);
          m_list[i].Nettoschaeden.Text = m_currency.Format(-result.mw, false);
        }
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.tableLayoutPanel1 = new TableLayoutPanel();
      this.cur1 = new Label();
      this.ArbeitsaufwandBox = new DoubleBox();
      this.cur3 = new Label();
      this.aktuelleVB = new Label();
      this.RLZBox = new DoubleBox();
      this.label3 = new Label();
      this.EKKBox = new DoubleBox();
      this.label9 = new Label();
      this.maxKR = new Label();
      this.TCR2 = new Label();
      this.TCR3 = new Label();
      this.TCR1 = new Label();
      this.flowLayoutPanel1 = new FlowLayoutPanel();
      this.tableLayoutPanel2 = new TableLayoutPanel();
      this.label1 = new Label();
      this.label2 = new Label();
      this.tableLayoutPanel1.SuspendLayout();
      this.flowLayoutPanel1.SuspendLayout();
      this.tableLayoutPanel2.SuspendLayout();
      this.components = new Container();
      this.errorProvider1 = new ErrorProvider(this.components);
      ((ISupportInitialize)(this.errorProvider1)).BeginInit();
      this.SuspendLayout();
      //
      // errorProvider1
      //
      this.errorProvider1.ContainerControl = this;
      //
      // tableLayoutPanel1
      //
      this.tableLayoutPanel1.AutoSize = true;
      this.tableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
      this.tableLayoutPanel1.ColumnCount = 3;
      this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
      this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
      this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
      this.tableLayoutPanel1.Controls.Add(this.cur1, 2, 2);
      this.tableLayoutPanel1.Controls.Add(this.ArbeitsaufwandBox, 1, 2);
      this.tableLayoutPanel1.Controls.Add(this.cur3, 2, 0);
      this.tableLayoutPanel1.Controls.Add(this.aktuelleVB, 0, 1);
      this.tableLayoutPanel1.Controls.Add(this.RLZBox, 1, 0);
      this.tableLayoutPanel1.Controls.Add(this.label3, 2, 1);
      this.tableLayoutPanel1.Controls.Add(this.EKKBox, 1, 1);
      this.tableLayoutPanel1.Controls.Add(this.label9, 0, 2);
      this.tableLayoutPanel1.Controls.Add(this.maxKR, 0, 0);
      this.tableLayoutPanel1.Location = new Point(3, 3);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 3;
      this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
      this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
      this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
      this.tableLayoutPanel1.Size = new Size(261, 66);
      this.tableLayoutPanel1.TabIndex = 41;
      //
      // cur1
      //
      this.cur1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.cur1.AutoSize = true;
      this.cur1.Location = new Point(243, 44);
      this.cur1.Name = "cur1";
      this.cur1.Size = new Size(13, 22);
      this.cur1.TabIndex = 52;
      this.cur1.Text = "€";
      this.cur1.TextAlign = ContentAlignment.MiddleLeft;
      //
      // ArbeitsaufwandBox
      //
      this.ArbeitsaufwandBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
      this.ArbeitsaufwandBox.ErrorProvider = this.errorProvider1;
      this.ArbeitsaufwandBox.Location = new Point(182, 45);
      this.ArbeitsaufwandBox.Margin = new Padding(3, 1, 3, 1);
      this.ArbeitsaufwandBox.MaxValue = double.MaxValue;
      this.ArbeitsaufwandBox.MinValue = double.MinValue;
      this.ArbeitsaufwandBox.Name = "ArbeitsaufwandBox";
      this.ArbeitsaufwandBox.Size = new Size(55, 20);
      this.ArbeitsaufwandBox.TabIndex = 4;
      this.ArbeitsaufwandBox.TextAlign = HorizontalAlignment.Right;
      this.ArbeitsaufwandBox.Validated += new EventHandler(this.ArbeitsaufwandBox_Validated);
      //
      // cur3
      //
      this.cur3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.cur3.AutoSize = true;
      this.cur3.Location = new Point(243, 3);
      this.cur3.Margin = new Padding(3);
      this.cur3.Name = "cur3";
      this.cur3.Size = new Size(15, 16);
      this.cur3.TabIndex = 20;
      this.cur3.Text = "%";
      this.cur3.TextAlign = ContentAlignment.MiddleLeft;
      //
      // aktuelleVB
      //
      this.aktuelleVB.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.aktuelleVB.AutoSize = true;
      this.aktuelleVB.Location = new Point(3, 25);
      this.aktuelleVB.Margin = new Padding(3);
      this.aktuelleVB.Name = "aktuelleVB";
      this.aktuelleVB.Size = new Size(116, 16);
      this.aktuelleVB.TabIndex = 38;
      this.aktuelleVB.Text = "Eigenkapitalkostensatz";
      this.aktuelleVB.TextAlign = ContentAlignment.MiddleLeft;
      //
      // RLZBox
      //
      this.RLZBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
      this.RLZBox.ErrorProvider = this.errorProvider1;
      this.RLZBox.Location = new Point(182, 1);
      this.RLZBox.Margin = new Padding(3, 1, 3, 1);
      this.RLZBox.MaxValue = double.MaxValue;
      this.RLZBox.MinValue = double.MinValue;
      this.RLZBox.Name = "RLZBox";
      this.RLZBox.Size = new Size(55, 20);
      this.RLZBox.TabIndex = 1;
      this.RLZBox.TextAlign = HorizontalAlignment.Right;
      this.RLZBox.Validated += new EventHandler(this.RLZBox_Validated);
      //
      // label3
      //
      this.label3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.label3.AutoSize = true;
      this.label3.Location = new Point(243, 22);
      this.label3.Name = "label3";
      this.label3.Size = new Size(15, 22);
      this.label3.TabIndex = 42;
      this.label3.Text = "%";
      this.label3.TextAlign = ContentAlignment.MiddleLeft;
      //
      // EKKBox
      //
      this.EKKBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
      this.EKKBox.ErrorProvider = this.errorProvider1;
      this.EKKBox.Location = new Point(182, 23);
      this.EKKBox.Margin = new Padding(3, 1, 3, 1);
      this.EKKBox.MaxValue = double.MaxValue;
      this.EKKBox.MinValue = double.MinValue;
      this.EKKBox.Name = "EKKBox";
      this.EKKBox.Size = new Size(55, 20);
      this.EKKBox.TabIndex = 2;
      this.EKKBox.TextAlign = HorizontalAlignment.Right;
      this.EKKBox.Validated += new EventHandler(this.EKKBox_Validated);
      //
      // label9
      //
      this.label9.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.label9.AutoSize = true;
      this.label9.Location = new Point(3, 44);
      this.label9.Name = "label9";
      this.label9.Size = new Size(173, 22);
      this.label9.TabIndex = 50;
      this.label9.Text = "Arbeitsaufwand Risikomanagement";
      this.label9.TextAlign = ContentAlignment.MiddleLeft;
      //
      // maxKR
      //
      this.maxKR.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.maxKR.AutoSize = true;
      this.maxKR.BackColor = Color.Transparent;
      this.maxKR.Location = new Point(3, 3);
      this.maxKR.Margin = new Padding(3);
      this.maxKR.Name = "maxKR";
      this.maxKR.Size = new Size(100, 16);
      this.maxKR.TabIndex = 6;
      this.maxKR.Text = "Risikoloser Zinssatz";
      this.maxKR.TextAlign = ContentAlignment.MiddleLeft;
      //
      // TCR2
      //
      this.TCR2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.TCR2.AutoSize = true;
      this.TCR2.Location = new Point(4, 87);
      this.TCR2.Margin = new Padding(3);
      this.TCR2.Name = "TCR2";
      this.TCR2.Size = new Size(171, 13);
      this.TCR2.TabIndex = 40;
      this.TCR2.Text = "kalkulatorische Eigenkapitalkosten";
      this.TCR2.TextAlign = ContentAlignment.MiddleLeft;
      //
      // TCR3
      //
      this.TCR3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.TCR3.AutoSize = true;
      this.TCR3.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
      this.TCR3.Location = new Point(4, 107);
      this.TCR3.Margin = new Padding(3);
      this.TCR3.Name = "TCR3";
      this.TCR3.Size = new Size(109, 13);
      this.TCR3.TabIndex = 41;
      this.TCR3.Text = "Total Cost of Risk";
      this.TCR3.TextAlign = ContentAlignment.MiddleLeft;
      //
      // TCR1
      //
      this.TCR1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
      this.TCR1.AutoSize = true;
      this.TCR1.Location = new Point(4, 67);
      this.TCR1.Margin = new Padding(3);
      this.TCR1.Name = "TCR1";
      this.TCR1.Size = new Size(87, 13);
      this.TCR1.TabIndex = 53;
      this.TCR1.Text = "Deckungskapital";
      this.TCR1.TextAlign = ContentAlignment.MiddleLeft;
      //
      // flowLayoutPanel1
      //
      this.flowLayoutPanel1.AutoSize = true;
      this.flowLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
      this.flowLayoutPanel1.Controls.Add(this.tableLayoutPanel1);
      this.flowLayoutPanel1.Controls.Add(this.tableLayoutPanel2);
      this.flowLayoutPanel1.FlowDirection = FlowDirection.TopDown;
      this.flowLayoutPanel1.Location = new Point(3, 3);
      this.flowLayoutPanel1.Name = "flowLayoutPanel1";
      this.flowLayoutPanel1.Size = new Size(267, 202);
      this.flowLayoutPanel1.TabIndex = 42;
      //
      // tableLayoutPanel2
      //
      this.tableLayoutPanel2.AutoSize = true;
      this.tableLayoutPanel2.AutoSizeMode = AutoSizeMode.GrowAndShrink;
      this.tableLayoutPanel2.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single;
      this.tableLayoutPanel2.ColumnCount = 2;
      this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
      this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
      this.tableLayoutPanel2.Controls.Add(this.TCR1, 0, 3);
      this.tableLayoutPanel2.Controls.Add(this.TCR2, 0, 4);
      this.tableLayoutPanel2.Controls.Add(this.TCR3, 0, 5);
      this.tableLayoutPanel2.Controls.Add(this.label1, 0, 1);
      this.tableLayoutPanel2.Controls.Add(this.label2, 0, 2);
      this.tableLayoutPanel2.Location = new Point(3, 75);
      this.tableLayoutPanel2.Name = "tableLayoutPanel2";
      this.tableLayoutPanel2.RowCount = 6;
      this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
      this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
      this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
      this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
      this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
      this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
      this.tableLayoutPanel2.Size = new Size(180, 124);
      this.tableLayoutPanel2.TabIndex = 42;
      //
      // label1
      //
      this.label1.AutoSize = true;
      this.label1.Location = new Point(4, 22);
      this.label1.Name = "label1";
      this.label1.Size = new Size(45, 13);
      this.label1.TabIndex = 54;
      this.label1.Text = "Prämien";
      //
      // label2
      //
      this.label2.AutoSize = true;
      this.label2.Location = new Point(4, 43);
      this.label2.Name = "label2";
      this.label2.Size = new Size(74, 13);
      this.label2.TabIndex = 55;
      this.label2.Text = "Nettoschäden";
      //
      // FormRisikoKostenKalkulator
      //
      this.AutoScaleDimensions = new SizeF(6F, 13F);
      this.AutoScaleMode = AutoScaleMode.Font;
      this.AutoSize = true;
      this.BackColor = Color.Transparent;
      this.Controls.Add(this.flowLayoutPanel1);
      this.Name = "FormRisikoKostenKalkulator";
      this.Size = new Size(402, 295);
      this.tableLayoutPanel1.ResumeLayout(false);
      this.tableLayoutPanel1.PerformLayout();
      this.flowLayoutPanel1.ResumeLayout(false);
      this.flowLayoutPanel1.PerformLayout();
      this.tableLayoutPanel2.ResumeLayout(false);
      this.tableLayoutPanel2.PerformLayout();
      ((ISupportInitialize)(this.errorProvider1)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    /// <summary>
    /// Holds the six labels of one mix, placed in rows 0 to 5 by Insert: title, premiums, net
    /// losses, coverage capital, capital costs, TCR.
    /// </summary>
    private class CColumn
    {
      public Label titel;
      public Label Deckungskapital;
      public Label EKK;
      public Label TCR;
      public Label Praemien;
      public Label Nettoschaeden;

      public CColumn()
      {
        titel = new Label();
        titel.TextAlign = ContentAlignment.MiddleCenter;
        titel.AutoSize = true;
        Deckungskapital = new Label();
        Deckungskapital.TextAlign = ContentAlignment.MiddleRight;
        Deckungskapital.AutoSize = true;
        Deckungskapital.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Bottom;
        EKK = new Label();
        EKK.TextAlign = ContentAlignment.MiddleRight;
        EKK.AutoSize = true;
        EKK.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Bottom;
        TCR = new Label();
        TCR.TextAlign = ContentAlignment.MiddleRight;
        TCR.AutoSize = true;
        TCR.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Bottom;
        Praemien = new Label();
        Praemien.TextAlign = ContentAlignment.MiddleRight;
        Praemien.AutoSize = true;
        Praemien.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Bottom;
        Nettoschaeden = new Label();
        Nettoschaeden.TextAlign = ContentAlignment.MiddleRight;
        Nettoschaeden.AutoSize = true;
        Nettoschaeden.Anchor = AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Bottom;
      }

      public void Insert(TableLayoutPanel tpl, int column)
      {
        // Table column 1 is titled "Mix 0", so the title matches the list index i.
        titel.Text = $"Mix {column - 1}";
        tpl.Controls.Add(titel, column, 0);
        tpl.Controls.Add(Praemien, column, 1);
        tpl.Controls.Add(Nettoschaeden, column, 2);
        tpl.Controls.Add(Deckungskapital, column, 3);
        tpl.Controls.Add(EKK, column, 4);
        tpl.Controls.Add(TCR, column, 5);
      }

      /// <summary>
      /// The labels are disposed, so an instance cannot be reinserted after this call. This is why
      /// SetColumns also drops it from m_list.
      /// </summary>
      public void Remove(TableLayoutPanel tpl)
      {
        tpl.Controls.Remove(titel);
        tpl.Controls.Remove(Deckungskapital);
        tpl.Controls.Remove(EKK);
        tpl.Controls.Remove(TCR);
        tpl.Controls.Remove(Nettoschaeden);
        tpl.Controls.Remove(Praemien);
        titel.Dispose();
        Deckungskapital.Dispose();
        EKK.Dispose();
        TCR.Dispose();
        Nettoschaeden.Dispose();
        Praemien.Dispose();
      }

      // set all values to empty
      public void SetEmpty()
      {
        // The title label is not cleared, so the column still shows its mix number.
        Deckungskapital.Text = string.Empty;
        EKK.Text = string.Empty;
        TCR.Text = string.Empty;
        Nettoschaeden.Text = string.Empty;
        Praemien.Text = string.Empty;
        
      }
    }
  }
}
