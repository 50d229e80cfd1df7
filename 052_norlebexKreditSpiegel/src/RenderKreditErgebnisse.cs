/*
 * Builds the loan-results table. Each loan gets one row with a clickable name, nominal, liability
 * mark and term. When simulation findings exist, the row also gets a start column and one EUR
 * residual-debt column per simulated period. With findings, GroupFunction sorts loans recursively
 * into firm, bank and liability groups, or bank first when GroupByBank is set. ErgLine adds each
 * row's values into the innermost group's sums, Grouping.Add rolls them outward, and SumLine
 * writes a subtotal row per group, ending in a grand total. SetDocument must run before
 * RenderTable because it supplies the document wrapper, loan inventory and findings.
 */
using norlebex.Divers;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Sim;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace norlebex.KreditSpiegel
{
    [ReportAttribute("Kreditergebnisse", "Kreditergebnisse")]
    public class RenderKreditErgebnisse : TableRenderInfo, IRenderDocument
    {
        /// <summary>
        /// Filled by SetDocument, and ki can also be replaced through SetData. sim may be null,
        /// which makes RenderTable produce an ungrouped list without period columns.
        /// </summary>
        private Kreditinventar ki;
        private Findings sim;
        private KreditDoc kd;
        /// <summary>
        /// When true, banks form the outermost grouping level instead of firms; the ByBank subclass
        /// sets it in its constructor.
        /// </summary>
        public bool GroupByBank = false;

        /// <summary>
        /// Holds one brush per grouping level, in nesting order. Its length also fixes how many
        /// narrow colour columns lead every row, which keeps title, data and subtotal rows aligned.
        /// </summary>
        protected Brush[] brushes;

        /// <summary>
        /// Appends one loan row and, with findings, adds its start value into sum[0] and each
        /// period's value into sum[j + 1]. sum may be null when sim is null, because it is then
        /// never touched.
        /// </summary>
        protected void ErgLine(BaseKredit kredit, double[] sum)
        {
            TableRow row = table.AddRow();
            TableCell cell = new TableCell(kredit.bezeichnung, false);
            cell.link = kredit;
            cell.Clicked += OnKreditClicked;
            for (int i = 0; i < brushes.Length; i++) row.AddCell().brush = brushes[i];
            row.AddCell(cell);
            row.AddCell(string.Format("{0:#,##0} {1}", kredit.nominal, kredit.waehrung), false);
            row.AddCell(kredit.Haftungskredit ? "x" : string.Empty, false).align = ContentAlignment.MiddleCenter;
            row.AddCell(string.Format("{0}-{1}", kredit.anfang.ToShortDateString(), kredit.Kreditphasen.ende.ToShortDateString()), false);
            var curr = Evdavik.Aggr.Allg.CURRENCY.Wrap(kd.doc).Content;
            if (sim != null)
            {
                // With no simulated periods, the parameters come from the parameterless overload.
                ZinsParam zp = sim.MaxPeriods > 0 ? kd.ZinsParam(sim.MaxPeriods) : kd.ZinsParam();
                if (kredit.IsDispo)
                {
                    // Credit lines start from the first phase's weight converted to EUR at time 0,
                    // then show the simulated draw per period. A missing result gives an empty
                    // cell and adds nothing to the sums.
                    row.AddCell(curr.Format(zp.ConvertToEUR((kredit.Phasen[0] as PhaseDispo).Gewicht, 0, kredit.waehrung), false), false);
                    sum[0] += zp.ConvertToEUR((kredit.Phasen[0] as PhaseDispo).Gewicht, 0, kredit.waehrung);
                    for (int j = 0; j < sim.MaxPeriods; j++)
                    {
                        Result data = sim.Result[string.Format(kredit.IsDispo ? "{0}_Inanspruchnahme" : "{0}_Rest", kredit.id), j, 0];
                        if (data == null)
                            row.AddCell(string.Empty, false);
                        else
                        {
                            row.AddCell(curr.Format(data.mw, false), false);
                            sum[j + 1] += data.mw;
                        }
                    }
                }
                else
                {
                    // A loan that begins on the first planning's start date has no debt yet, so
                    // its start column is 0; otherwise it shows the residual debt at that date.
                    // Each following column is the residual debt at the end of balance interval j.
                    row.AddCell(curr.Format(kredit.anfang == kd.Planungen[0].startdate ? 0 : kredit.Kreditphasen.RestschuldEUR(kd.Planungen[0].startdate, zp), false), false);
                    sum[0] += kredit.anfang == kd.Planungen[0].startdate ? 0 : kredit.Kreditphasen.RestschuldEUR(kd.Planungen[0].startdate, zp);
                    for (int j = 0; j < sim.MaxPeriods; j++)
                    {
                        row.AddCell(curr.Format(kredit.Kreditphasen.RestschuldEUR(zp.Bilanzintervalle[j].ende, zp), false), false);
                        sum[j + 1] += kredit.Kreditphasen.RestschuldEUR(zp.Bilanzintervalle[j].ende, zp);
                    }
                }
            }
        }

        protected void OnKreditClicked(object link)
        {
            ((BaseKredit)link).OnActivate();
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            table.align = ContentAlignment.MiddleRight;
            TableRow title = table.AddRow();
            title.CopyProperties(Evdavik.Elements.Table.TableStyles.Title);
            double[] sums0 = null;
            var currency = Evdavik.Aggr.Allg.CURRENCY.Wrap(kd.doc).Content;
            // One column for the start plus one per simulated period. For example, MaxPeriods 3
            // gives 4 sum slots and 4 number columns.
            var phasenzahl = sim == null ? 1 : sim.MaxPeriods + 1;

            // allgemein is the root group, with depth 0 and no selector, so its fixed title
            // "Summe" is needed for Title to work. Its subtotal row becomes the grand total.
            Grouping allgemein = new Grouping() { m_title = "Summe", m_sum = new double[phasenzahl] };
            Grouping meineBank = new Grouping() { m_background = Brushes.CadetBlue, m_selector = x => x.bank ?? string.Empty, m_sum = new double[phasenzahl], m_titleselector = x => x.bank ?? string.Empty };
            Grouping meineFirma = new Grouping() { m_background = Brushes.DarkKhaki, m_selector = x => x.firma ?? string.Empty, m_sum = new double[phasenzahl], m_titleselector = x => x.firma ?? string.Empty };
            Grouping mitHaftung = new Grouping() { m_background = Brushes.DarkGray, m_selector = x => x.Haftungskredit.ToString(), m_titleselector = x => x.Haftungskredit ? "Mit Haftung" : "Ohne Haftung ", m_sum = new double[phasenzahl] };
            var grouping = GroupByBank ? new Grouping[]{ meineBank, meineFirma, mitHaftung } : new Grouping[] { meineFirma, meineBank, mitHaftung };
            // Taken after the order is chosen, so the colour columns follow the nesting order.
            this.brushes = grouping.Select(x => x.m_background).ToArray();

            title.brush = brushes[0];
            // Depth i + 1 tells SumLine how many colour cells to draw before the group title.
            for (int i = 0; i < grouping.Length; i++) grouping[i].m_deep = i + 1;

            for (int i = 0; i < brushes.Length; i++) title.AddCell(string.Empty, false);
            title.AddCell(string.Empty, false);
            title.AddCell("Nominal", false);
            title.AddCell("Haftungs\r\nkredit", false);
            title.AddCell("Laufzeit", false);

            if (sim != null)
            {
                sums0 = new double[phasenzahl];
                var year = kd.Planungen[0].enddate;
                // Year labels start one year before the first planning's end year. With end year Y
                // and 4 columns they read Y-1, Y, Y+1, Y+2.
                for (int k = -1; k < phasenzahl - 1; k++) 
                    title.AddCell((year.Year + k).ToString(), false);
                GroupFunction(grouping, ki.kredite, allgemein, currency);
            }
            else
            {
                // Without findings, each loan gets a plain row in inventory order, with no sums or
                // subtotals.
                foreach (BaseKredit kredit in ki.kredite)
                {
                    ErgLine(kredit, sums0);
                }
            }
            for (int i = 0; i < brushes.Length; i++) table.Columns[i].fixedwidth = 8;
            table.KeepAllTogether();
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
        }

        /// <summary>
        /// One grouping level. m_selector picks the key that splits loans, m_titleselector or a
        /// fixed m_title names the group, and m_sum accumulates the current group's column totals.
        /// </summary>
        protected class Grouping
        {
            public Func<BaseKredit, string> m_selector;
            public string m_title;
            public Func<BaseKredit, string> m_titleselector;
            public Brush m_background;
            public double[] m_sum;
            public int m_deep;
            public void Add(Grouping inner)
            {
                // Moves the inner totals into this group and zeroes them, so the same inner
                // Grouping can be reused for the next sibling group. Both arrays are built with
                // the same length.
                for (int k = 0; k < m_sum.Length; k++) { m_sum[k] += inner.m_sum[k]; inner.m_sum[k] = 0; }
            }
            public string Title(BaseKredit k)
            {
                // A fixed title takes precedence over the selector.
                return this.m_title ?? this.m_titleselector.Invoke(k);
            }
        }

        /// <summary>
        /// Recursively renders items under the remaining grouping levels and finishes with a
        /// subtotal row for outer at outer's depth. Empty input produces nothing, not even a zero
        /// row.
        /// </summary>
        protected void GroupFunction(IEnumerable<Grouping> grouping, IEnumerable<BaseKredit> items, Grouping outer, INumberConvertible<double> currency)
        {
            if (items.Count() == 0) return;
            Grouping next = grouping.FirstOrDefault();
            if (next == null)
            {
                // At the innermost level, loans are sorted by name and their values are summed
                // straight into outer.
                foreach (BaseKredit kredit in items.OrderBy(x => x.bezeichnung))
                    ErgLine(kredit, outer.m_sum);
            }
            else
            {
                grouping = grouping.Skip(1);
                // When all items share one key, the level is skipped instead of producing a
                // single-member subtotal. The outer title is temporarily joined with that key's
                // title, e.g. "Summe, FirmaA", and the recursive call writes the subtotal under
                // the combined title.
                if (items.Select(next.m_selector).Distinct().Count() <= 1)
                {
                    var custom = outer.m_title;
                    outer.m_title = outer.Title(items.First()) + ", " + next.Title(items.First());
                    GroupFunction(grouping, items, outer, currency);
                    // Restored so that later Title lookups by the caller see the original title or
                    // selector again.
                    outer.m_title = custom;
                    return;
                }
                else
                {
                    // Groups are visited in key order. For liability the keys are bool strings, so
                    // "False" (Ohne Haftung) comes before "True".
                    foreach (var group in items.GroupBy(next.m_selector).OrderBy(x => x.Key))
                    {
                        GroupFunction(grouping, group, next, currency);
                        // After each child group's subtotal row, its totals are folded into outer
                        // and reset for the next sibling.
                        outer.Add(next);
                    }
                }
            }
            // Summenzeile
            SumLine(outer.m_deep, outer.Title(items.First()), outer.m_background, outer.m_sum, currency);
        }

        /// <summary>
        /// Writes a subtotal row: deep colour cells, then a title spanning the rest of the
        /// descriptive columns so the numbers line up. With 3 levels and deep 1, the title spans 4
        /// + 3 - 1 = 6 cells. It reads sim.MaxPeriods, so it is only reached with findings present.
        /// </summary>
        protected void SumLine(int deep, string title, Brush background, double[] sum, INumberConvertible<double> currency)
        {
            TableRow row = table.AddRow();
            row.CopyProperties(Evdavik.Elements.Table.TableStyles.Header);
            if (background != null) row.brush = background;
            for (int i = 0; i < deep; i++) row.AddCell().brush = brushes[i];
            var cell = row.AddCell(title, false);
            cell.colspan = 4 + brushes.Length - deep;
            cell.align = ContentAlignment.MiddleLeft;
            for (int j = 0; j <= sim.MaxPeriods; j++)
                row.AddCell(currency.Format(sum[j], false), false);
        }

        public void SetData(Kreditinventar ki)
        {
            this.ki = ki;
        }

        #region IRenderDocument Member

        /// <summary>
        /// The findings taken from the document may be absent.
        /// </summary>
        void IRenderDocument.SetDocument(IDocument doc)
        {
            kd = new KreditDoc(doc);
            ki = doc.Get(KS.Kredite);
            sim = doc.Findings();
        }

        #endregion
    }

    /// <summary>
    /// The same report, with banks as the outermost grouping level.
    /// </summary>
    [ReportAttribute("KreditergebnisseByBank", "KreditergebnisseByBank")]
    public class RenderKreditErgebnisseByBank : RenderKreditErgebnisse
    {
        public RenderKreditErgebnisseByBank()
        {
            GroupByBank = true;
        }
    }
}
