/*
 * Shows a credit's effect on planned balance sheets with and without ABS. A third read-only grid
 * is laid over DataGrid1's place and bound to a five-column table. On each refresh,
 * UpdateZahlungsreihe works out how much of each balance interval the credit's term covers. It
 * passes these fractions to PreviewABS and writes one row per planned financial statement, showing
 * the planned receivables and interest expense beside the values from PreviewABS.
 */
using System;
using System.Windows.Forms;
using System.Data;
using Evdavik;
// using Evdavik.Base;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
// using norlebex.Common;
using norlebex.Divers;
using norlebex.uprofil;
using teldarel.data;
using Evdavik.Services;
using Evdavik.Documents;
using Evdavik.Aggr;
using teldarel.common;

namespace norlebex.KreditSpiegel
{
  public class FormKreditABS :
    FormKredit
  {
    /// <summary>
    /// Grid that takes DataGrid1's position, size and anchoring and shows dt3.
    /// </summary>
    protected DataGrid DataGrid3;
    /// <summary>
    /// Table named "bilanz", the name the grid's table style maps to.
    /// </summary>
    protected DataTable dt3;
    protected IDocument m_doc;

    /// <summary>
    /// The one FormABS phase control passed to the base is later read back as m_Controls[0] and
    /// cast to FormABS.
    /// </summary>
    public FormKreditABS(IDocument doc) :
      base(new IPhaseControl[] { new FormABS() }, false, false)
    {
      // Set before InitTableBilanz3, which picks the number format from the document's currency.
      m_doc = doc;
      DataGrid3 = new DataGrid();
      DataGrid3.Location = DataGrid1.Location;
      DataGrid3.Size = DataGrid1.Size;
      DataGrid3.ReadOnly = true;
      DataGrid3.CaptionText = DataGrid2.CaptionText;
      DataGrid3.AllowSorting = false;
      DataGrid3.RowHeadersVisible = false;
      DataGrid3.Anchor = DataGrid1.Anchor;
      InitTableBilanz3();
      Controls.Add(DataGrid3);
    }

    private void InitTableBilanz3()
    {
      // Without a document the value columns use a plain two-decimal format and no formatter.
      string f = "#,##0.00";
      IFormatProvider currencyFormatter = null;
      if (m_doc != null)
      {
        currencyFormatter = new CurrencyFormatterWithoutUnit(m_doc.Currency());
        f = numberstyle.currency.ToString();
      }
      dt3 = new DataTable("bilanz");
      dt3.Columns.Add(new DataColumn("Datum"));
      dt3.Columns.Add(new DataColumn("Forderungen", typeof(double)));
      dt3.Columns.Add(new DataColumn("Zinsaufwand", typeof(double)));
      dt3.Columns.Add(new DataColumn("ForderungenABS", typeof(double)));
      dt3.Columns.Add(new DataColumn("ZinsaufwandABS", typeof(double)));
      DataGrid3.DataSource = dt3.DefaultView;
      DataGrid3.TableStyles.Clear();
      DataGridTableStyle style = new DataGridTableStyle();
      style.MappingName = "bilanz";
      DataGridTextBoxColumn tb = new DataGridTextBoxColumn();
      tb.MappingName = "Datum";
      tb.HeaderText = "Datum";
      tb.Width = 140;
      style.GridColumnStyles.Add(tb);
      tb = new DataGridTextBoxColumn();
      tb.MappingName = "Forderungen";
      tb.HeaderText = "Forderungen ohne ABS";
      tb.Alignment = HorizontalAlignment.Right;
      tb.Format = f;
      tb.FormatInfo = currencyFormatter;
      tb.Width = 140;
      style.GridColumnStyles.Add(tb);
      tb = new DataGridTextBoxColumn();
      tb.MappingName = "Zinsaufwand";
      tb.HeaderText = "Zinsaufwand ohne ABS";
      tb.Alignment = HorizontalAlignment.Right;
      tb.Format = f;
      tb.FormatInfo = currencyFormatter;
      tb.Width = 140;
      style.GridColumnStyles.Add(tb);
      tb = new DataGridTextBoxColumn();
      tb.MappingName = "ForderungenABS";
      tb.HeaderText = "Forderungen mit ABS";
      tb.Alignment = HorizontalAlignment.Right;
      tb.Format = f;
      tb.FormatInfo = currencyFormatter;
      tb.Width = 140;

      style.GridColumnStyles.Add(tb);
      tb = new DataGridTextBoxColumn();
      tb.MappingName = "ZinsaufwandABS";
      tb.HeaderText = "Zinsaufwand mit ABS";
      tb.Format = f;
      tb.FormatInfo = currencyFormatter;
      tb.Width = 140;
      tb.Alignment = HorizontalAlignment.Right;
      style.GridColumnStyles.Add(tb);

      DataGrid3.TableStyles.Add(style);
    }

    protected override void UpdateZahlungsreihe()
    {
      // Leaves the table unchanged while m_set is positive or no document is set.
      if (m_set > 0 || m_doc == null)
        return;
      DispoParameter prm =  m_doc.Get<DispoParameter>(KS.DispoParameter);
      // The selected indicator supplies the label text and is also handed to PreviewABS.
      DispoKennzahl dk = KSSetup.Dispokennzahlen().Find(prm.abskennzahl);
      ((FormABS)m_Controls[0]).setlabel(dk.ScaleDescription, Evdavik.Aggr.CultureAttributes.NumberStyleFormat(Central.Instance.GlobalTemplates().isttemplate.SourceTemplate.GetTemplate(dk.member)));
      // Emptied first, so the rows always reflect the current credit, or stay empty if the start
      // check below fails.
      dt3.Clear();

      try
      {
        teldarel.data.Jahresabschluesse PlanJa = m_doc.PlanJahresabschluesse();
        PhaseABS pfix = (PhaseABS)m_kredit.Phasen[0];

        double[] fractions = new double[m_zinsparam.Bilanzintervalle.Length];
        // int.MaxValue as the not-found marker: until an interval holds the end date, no index
        // counts as past the end.
        int idemin = int.MaxValue;
        int idemax2 = int.MaxValue;
        // Rows are computed only if the credit starts no earlier than the first balance interval.
        if (DateTime.Compare(m_kredit.anfang, m_zinsparam.Bilanzintervalle[0].anfang) >= 0)
        {
          for (int i = 0; i < m_zinsparam.Bilanzintervalle.Length; i++)
          {
            if (m_zinsparam.Bilanzintervalle[i].Contains(m_kredit.anfang))
              idemin = i;
            if (m_zinsparam.Bilanzintervalle[i].Contains(m_kredit.Kreditphasen.ende))
              idemax2 = i;
            // Example: the credit starts mid-interval 1 and ends in interval 3 of five, giving
            // fractions [0, part-year, 1, part-year, 0]. The edge intervals get the overlap with
            // the term in years. If no interval holds the end, every interval after the start gets
            // 1.
            if ((i < idemin) | (i > idemax2))
              fractions[i] = 0;
            else
              if ((i == idemin) | (i == idemax2))
              {
                Interval intersection = m_zinsparam.Bilanzintervalle[i].Intersect(m_kredit.Kreditphasen.Laufzeit);
                fractions[i] = intersection.LengthInYears;
              }
              else
                fractions[i] = 1;
          }

          // The fractions and the start and end indices idemin and idemax2 go to PreviewABS
          // together with the plan statements.
          PreviewABS previewABS = new PreviewABS(m_doc.RisikofaktorenInventar(), m_kredit.nominal, fractions, pfix.bonitaetsgrenze, pfix.Zinssatz, idemin, idemax2, PlanJa, dk);
          for (int j = 0; j < PlanJa.Length; j++)
          {
            DataRow tr = dt3.NewRow();
            Jahresabschluss ja = PlanJa[j];
            // Period label, for example "start-end" as two short dates.
            tr["Datum"] = string.Format("{0}-{1}", ja.startdate.ToShortDateString(), ja.enddate.ToShortDateString());
            // Name lookups on DataColumnCollection fall back to case-insensitive matching, so
            // these lowercase keys reach the capitalized columns.
            tr["zinsaufwand"] = ja["zinsaufwendungen"];
            tr["forderungen"] = ja["forderungen"];
            // The ABS result for plan year j supplies the "mit ABS" columns.
            Jahresabschluss jaabs = previewABS.Action(j);
            tr["zinsaufwandABS"] = jaabs["zinsaufwendungen"];
            tr["forderungenABS"] = jaabs["forderungen"];
            dt3.Rows.Add(tr);
          }
        }
      }
      catch (System.Exception o)
      {
        // Any exception is reported and ends the loop, so rows added before the failure stay in
        // the table.
        Central.Instance.ErrorHandler().ReportError(o);
      }
    }
  }
}
