/*
 * Shows a mezzanine credit in a data grid, with one row for each balance interval.
 * UpdateZahlungsreihe first validates the credit. It then rebuilds the bilanz table through
 * InitTableBilanz, whose numeric column headers come from CreateColumn's template lookup. Finally
 * it fills in interest expense and splits the accrued amount into two liability columns.
 * InitTableKredit builds a separate kredit table with fixed headers and a block of columns per
 * instrument. Both builders replace DataGrid1's data source and table styles, so they must run
 * before rows are added.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
// using Render;
// using norlebex.Tools.Render;
// using FExcel;
using norlebex.Divers;
using Evdavik;
using Evdavik.Services;
using Evdavik.Aggr.Tools;

namespace norlebex.KreditSpiegel
{
		public class FormMezzanineFrame : FormKredit
		{
        /// <summary>
        /// Passes a single FormMezzanine as the only phase control to the FormKredit base.
        /// </summary>
        public FormMezzanineFrame() : base(new IPhaseControl[] { new FormMezzanine() }, false, false)
        { }

        /// <summary>
        /// Recreates dt2 with a text date column and three numeric columns and binds DataGrid1 to
        /// it; while both grids are hidden it returns early and leaves dt2 as it was.
        /// </summary>
        private void InitTableBilanz()
        {
            if (!DataGrid1.Visible && !DataGrid2.Visible) return;

            string w = "#,##0.00";
            int n = m_kredit.Instrumente.Length;

            dt2 = new DataTable("bilanz");
            dt2.Columns.Add(new DataColumn("Datum", typeof(string)));
            dt2.Columns.Add(new DataColumn("sonstPassiva", typeof(double)));
            dt2.Columns.Add(new DataColumn("zinsaufwendungenNonDispo", typeof(double)));
            dt2.Columns.Add(new DataColumn("langfristigeBankverbindlichkeiten", typeof(double)));

            DataGrid1.DataSource = dt2.DefaultView;

            // Clearing first leaves only the one style, whose MappingName must equal the DataTable
            // name bilanz for the grid to apply it.
            DataGrid1.TableStyles.Clear();
            DataGridTableStyle ts = new DataGridTableStyle();
            ts.MappingName = "bilanz";
            DataGridTextBoxColumn col = new DataGridTextBoxColumn();
            col.MappingName = "Datum";
            col.HeaderText = "Datum";
            col.Width = 140;
            ts.GridColumnStyles.Add(col);

            ts.GridColumnStyles.Add(CreateColumn("sonstPassiva", w));
            ts.GridColumnStyles.Add(CreateColumn("zinsaufwendungenNonDispo", w));
            ts.GridColumnStyles.Add(CreateColumn("langfristigeBankverbindlichkeiten", w));

            DataGrid1.TableStyles.Add(ts);
        }

        /// <summary>
        /// Builds a right-aligned numeric column, 200 wide, whose header is the label attribute of
        /// the global template found under the same name as the column.
        /// </summary>
        private  DataGridTextBoxColumn CreateColumn(string position, string cur)
        { 
            return new DataGridTextBoxColumn() 
            { 
                MappingName = position,
                HeaderText = _GlobalTemplates.GlobalTemplates((ICentralServiceProvider)Central.Instance).isttemplate.SourceTemplate.GetSafeTemplate(position).GetAttribute<string>(TemplateAttributes.LabelAttribute),
                Alignment = HorizontalAlignment.Right,
                Format = cur,
                Width = 200
            };
        }

        /// <summary>
        /// Works like InitTableBilanz for a table named kredit, but after the three fixed columns
        /// it adds a double column for every column each instrument previews, given its index i and
        /// the instrument count n.
        /// </summary>
        private void InitTableKredit()
      {
            if (!DataGrid1.Visible && !DataGrid2.Visible) return;

            string w = "#,##0.00";
            int n = m_kredit.Instrumente.Length;

			dt = new DataTable("kredit");
			dt.Columns.Add(new DataColumn("Datum",typeof(string)));
            dt.Columns.Add(new DataColumn("sonstPassiva", typeof(double)));
            dt.Columns.Add(new DataColumn("zinsaufwendungenNonDispo", typeof(double)));
            dt.Columns.Add(new DataColumn("langfristigeBankverbindlichkeiten", typeof(double)));

            for (int i = 0; i < n; i++)
            {
                foreach (DataGridTextBoxColumn col in m_kredit.Instrumente[i].PreviewColumns(i, n))
                    dt.Columns.Add(new DataColumn(col.MappingName,typeof(double)));
            }

            DataGrid1.DataSource = dt.DefaultView;

            DataGrid1.TableStyles.Clear();
            DataGridTableStyle ts = new DataGridTableStyle();
            ts.MappingName = "kredit";
            DataGridTextBoxColumn col2 = new DataGridTextBoxColumn();
            col2.MappingName = "Datum";
            col2.HeaderText = "Datum";
            col2.Width = 140;
            col2.Alignment = HorizontalAlignment.Left;
            ts.GridColumnStyles.Add(col2);

            col2 = new DataGridTextBoxColumn();
            col2.MappingName = "sonstPassiva";
            col2.HeaderText = "sonstige Passiva";
            col2.Alignment = HorizontalAlignment.Right;
            col2.Format = w;
            ts.GridColumnStyles.Add(col2);
            col2 = new DataGridTextBoxColumn();
            col2.MappingName = "zinsaufwendungenNonDispo";
            col2.HeaderText = "Zinsaufwand ohne Kontokorrent";
            col2.Alignment = HorizontalAlignment.Right;
            col2.Format = w;
            ts.GridColumnStyles.Add(col2);
            col2 = new DataGridTextBoxColumn();
            col2.MappingName = "langfristigeBankverbindlichkeiten";
            col2.HeaderText = "langfristige Verbindlichkeiten";
            col2.Alignment = HorizontalAlignment.Right;
            col2.Format = w;
            ts.GridColumnStyles.Add(col2);

            DataGrid1.TableStyles.Add(ts);
        }

        protected override void UpdateZahlungsreihe()
        {
            // Skips all work while m_set is positive.
            if (m_set > 0) return;

            DataGrid1.Visible = true;
            DataGrid2.Visible = false;

            if (!DataGrid1.Visible && !DataGrid2.Visible) return;

            InitTableBilanz();
            dt2.Clear();

            List<string> mes = new List<string>();
            // IsValid collects messages into mes, which are shown one per line; the rows below are
            // still computed.
            m_kredit.IsValid(mes);
            Message.Text = string.Join("\r\n", mes.ToArray());

            // Zeile 1: Kreditkonditionen
            Kreditphasen kreditphasen = m_kredit.Kreditphasen;
            Interval[] kreditPeriods = kreditphasen.KreditPeriods();
            // With no credit periods the table stays empty, but the grids are still refreshed.
            if (kreditPeriods != null && kreditPeriods.Length != 0)
            {
                // Only the first phase's parameters are used, and that phase must be a
                // PhaseMezzanine or the cast throws.
                PhaseMezzanine phase1 = (PhaseMezzanine)kreditphasen.phasen[0];

                double ek = phase1.fremdkapitalanteil;

                // Both markers start at int.MaxValue, so periods before the one containing the
                // credit start get f = 0 and zero values. Once the start is found, every later
                // period counts as inside until one contains the end date, or up to the last
                // period if none does.
                int startTermin = int.MaxValue;
                int endTermin = int.MaxValue;

                double faktor = 1;

                for (int periode = 0; periode < this.ZinsParam.Bilanzintervalle.Length; periode++)
                {
                    double f;
                    Interval m = this.ZinsParam.Bilanzintervalle[periode];
                    DataRow drNew = dt2.NewRow();

                    drNew["Datum"] = String.Format("{0}-{1}", m.anfang.ToShortDateString(), m.ende.ToShortDateString());
                    if (m.Contains(m_kredit.anfang))
                        startTermin = periode;
                    if (m.Contains(m_kredit.Kreditphasen.ende))
                        endTermin = periode;

                    // f is the share of the period the credit covers: the overlap in years for the
                    // first and last period, 1 in between; a start period overlapped for half a
                    // year gives f = 0.5.
                    if (periode < startTermin || periode > endTermin)
                        f = 0;
                    else if (periode == startTermin || periode == endTermin)
                        f = m.Intersect(m_kredit.Kreditphasen.Laufzeit).LengthInYears;
                    else
                        f = 1;

                    drNew["zinsaufwendungenNonDispo"] = 0;
                    drNew["sonstPassiva"] = 0;
                    drNew["langfristigeBankverbindlichkeiten"] = 0;

                    if ((periode >= startTermin && periode <= endTermin))
                    {
                        // Zinsen
                        if (periode > startTermin)
                            faktor *= (1 + this.ZinsParam.ZinsEWAt(phase1.Zinssatz, m.anfang, m_kredit.anfang));

                        // faktor compounds once for each period after the start, so with nominal
                        // 1,000,000 and a rate of 0.1 per period, fachstand is 1,000,000, then
                        // 1,100,000, then 1,210,000.
                        double fachstand = m_kredit.nominal * faktor;

                        // Cash interest on the accrued amount weighted by f, e.g. 1,000,000 × 0.5
                        // × a 0.05 coupon gives 25,000.
                        drNew["zinsaufwendungenNonDispo"] = fachstand * f * this.ZinsParam.ZinsEWAt(phase1.CashCoupon, m.anfang, m_kredit.anfang);

                        // In the end period both balance columns stay 0. Before it, fachstand is
                        // split by ek: ek 0.4 on 1,100,000 gives 660,000 to sonstPassiva and
                        // 440,000 to langfristigeBankverbindlichkeiten.
                        if (periode < endTermin)
                        {
                            drNew["sonstPassiva"] = fachstand * (1 - ek);
                            drNew["langfristigeBankverbindlichkeiten"] = fachstand * ek;                        
                        }
                    }

                    // A row is added for every balance interval, including zero rows outside the
                    // credit term.
                    dt2.Rows.Add(drNew);
                }
            }

            DataGrid1.Refresh();
            DataGrid2.Refresh();
        }
    }
}
