/*
 * Builds a landscape table of strategy dimensions and the costs of their measures. Every dimension
 * of every strategy group is visited in sorted order. A dimension whose control need is at least 4
 * gets a row with its indicator and last measurement, plus one sub-row per measure status that has
 * measures, showing count, cost and the cost's share of revenue. SetData must supply the
 * inventory, catalogue and revenue before RenderTable runs. Status-2 costs from all dimensions end
 * the table in two totals.
 */
using System.Linq;
using Evdavik;
using Evdavik.Services;
using Evdavik.Render;
using cp = Evdavik.Elements;
using Evdavik.Elements.Table;
using System.Drawing;

namespace norlebex.StraPos
{
  public class RenderSteuerungsbedarf : Evdavik.Render.TableRenderInfo
  {

    //========================================================================
    public RenderSteuerungsbedarf()
    {
      Landscape = true;
    }

    private Strategieinventar m_si;
    private Strategien m_katalog;
    /// <summary>
    /// Revenue divisor for every share cell. At 0 the double division gives infinity (NaN when the
    /// cost is also 0), and that value is what gets formatted.
    /// </summary>
    private double m_umsatz;
    //========================================================================
    public override void RenderTable(RenderLayoutArgs r)
    {
      //** table contents /////////////////////////////////////////////////////
      table = new TableDef();
      table.align = ContentAlignment.TopLeft;

      TableRow row;
      int zahl = 0;
      float kosten;

      var l = Central.Instance.Translator();
      //----- title
      if (r.printing)
      {
        row = table.AddRow();
        row.CopyProperties(TableStyles.Title);
        // Spans all nine columns: five for the dimension data and four for the measure columns.
        row.AddCell(l["VC.Steuerungsbedarf"]).colspan = 9;
      }

      //----- header
      row = table.AddRow();
      row.CopyProperties(TableStyles.Header);
      row.AddCell(l["VC.Strategiedimension"]);
      row.AddCell(l["VC.Steuerungsbedarf-Umgebrochen"]);
      row.AddCell(l["VC.StrategischeKennzahl"]);
      // Together with the three single cells before it, this two-column cell covers the five data
      // columns that the second header row leaves blank.
      row.AddCell(l["VC.LetzterWert"]).colspan = 2;
      row.AddCell(l["VC.Maßnahmen"]).colspan = 4;
      row.isheader = true;

      row = table.AddRow();
      // This blank lead cell sits under the five data headers, so the four sub-headers line up
      // under the measures cell.
      row.AddCell().colspan = 5;
      row.AddCell(l["VC.Status"]);
      row.AddCell(l["VC.Anzahl"]);
      row.AddCell(l["VC.Kosten"]);
      row.AddCell(l["VC.Umsatzanteil"]);
      row.CopyProperties(TableStyles.Header);
      row.isheader = true;

      // sum0 collects status-2 costs of dimensions shown in the table; sum3 collects those of
      // dimensions below the threshold.
      float sum0 = 0;
      float sum3 = 0;

      //----- body
      foreach (var d in m_si.groups(m_katalog)
        .SelectMany(g => g.dimensionen)
        .OrderBy(x => x))
      {
        // Dimensions with a control need below 4 get no row. Only their status-2 costs reach sum3,
        // and a NaN sum is dropped.
        if (d.steuerungsbedarf() < 4f)
        {
          // zahl is passed by ref, and its value after the call is read as the number of measures
          // for that status.
          float ksum = d.SummeEinfuehrungskostenJeMassnahmeStatus(2, ref zahl);
          if (zahl > 0 & !float.IsNaN(ksum))
            sum3 += ksum;
        }
        else
        {
          row = table.AddRow();
          row.AddCell(d.titel);
          row.AddCell(d.steuerungsbedarf().ToString());
          row.AddCell(d.strategischekennzahl);
          row.AddCell(d.LetzteMessung());
          row.AddCell(d.LetzterMesswert().ToString());

          //----- the inner cells
          int cind = 0;
          // Statuses 1 to 4 are tried in turn; a status without measures adds no cells.
          for (int i = 1; i <= 4; i++)
          {
            kosten = d.SummeEinfuehrungskostenJeMassnahmeStatus(i, ref zahl);

            if (zahl > 0)
            {
              // The first status with measures fills the dimension's own row. Each later one opens
              // a row whose blank five-column cell keeps it under the measure columns, so a
              // dimension with measures in statuses 1 and 3 spans two rows.
              if (cind > 0)
              {
                row = table.AddRow();
                row.AddCell().colspan = 5;
              }
              row.AddCell(Massnahme.statustext(i));
              row.AddCell(zahl.ToString());
              row.AddCell(kosten.ToString());
              // Example: kosten 5000 against revenue 200000 gives 0.025, which "0.#%" prints as
              // 2.5%.
              var relation = (float)(kosten / m_umsatz);
              row.AddCell(relation.ToString("0.#%"));
              // Only status-2 costs count toward the totals.
              if (i == 2 & !float.IsNaN(kosten))
                sum0 += kosten;
              ++cind;
            }
          }
          //----- when no inner cell is set
          if (cind == 0)
            row.AddCell().colspan = 4;

        }
      }

      //----- erste Summe
      row = table.AddRow();
      // The coloured top border separates the totals from the body.
      row.TopFrame = new Pen(Color.FromArgb(185, 233, 220));
      row.AddCell(l["VC.SummeEinfuehrungskostenAllerMaßnahmenMitSteuerungsbedarf"]).colspan = 7;
      row.AddCell(sum0.ToString());
      {
        var relation = (float)(sum0 / m_umsatz);
        row.AddCell(relation.ToString("0.#%"));
      }

      //----- zweite Summe
      row = table.AddRow();
      row.AddCell(l["VC.SummeEinfuehrungskostenAllerMaßnahmen"]).colspan = 7;
      // The second total adds the below-threshold status-2 costs, so it covers status 2 of every
      // dimension visited.
      row.AddCell((sum0 + sum3).ToString());
      {
        var relation = (float)((sum0 + sum3) / m_umsatz);
        row.AddCell(relation.ToString("0.#%"));
      }

      //----- set preferred width
      table.Columns[0].maxwidth = 180;
      table.Columns[1].maxwidth = 120;
      table.Columns[2].maxwidth = 180;

      //----- style
      TableStyles.DefaultTableFrame(table);
      table.Render(r.g);
    }

    //========================================================================
    public void SetData(Strategieinventar si, Strategien katalog, double umsatz)
    {
      m_si = si;
      m_umsatz = umsatz;
      m_katalog = katalog;
    }
  }
}
