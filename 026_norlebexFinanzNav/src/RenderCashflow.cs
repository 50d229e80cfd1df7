/*
 * Lays out a two-column cash-flow table, with labels on the left and one value column on the
 * right. SetData builds a CashflowRechnung from the last two years, then RenderTable calls
 * CreateContent. CreateContent walks a fixed sequence of line items through AddRow1 and inserts
 * subtotal rows through AddResultRow. Each line item carries a ResultType that decides whether its
 * value is the current figure or the change against the previous year, possibly sign-flipped or
 * clipped. When Jahresabschluesse() holds a single year, AddRow1 formats values through the
 * template formatter instead, and CreateContent leaves out all subtotals because m_cf is null.
 */
using System;
using System.Linq;
using System.Drawing;
using teldarel.data;
using teldarel.common;
using Evdavik;
using Evdavik.Render;
using Evdavik.Aggr;
using Evdavik.Properties;
// using Evdavik.Values;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.FinanzNav
{
    [ReportAttribute("CashflowRechnung", "Cash-Flow-Rechnung")]
    public class RenderCashflow : norlebex.uprofil.RenderIstJahresabschluss
    {
        /// <summary>
        /// Selects how AddRow1 derives a value from m_cf. Normal uses the current year and Diff the
        /// change to the previous year. MaxDiffValue clips negative changes to 0, the Neg variants
        /// flip the sign, and NegMinDiffValue is taken from CashflowRechnung.NegAbgeschnDiff.
        /// </summary>
        protected enum ResultType
        {
            NormalValue,
            DiffValue,
            MaxDiffValue,
            NegDiffValue,
            NegNormalValue,
            NegMinDiffValue,
        }

        /// <summary>
        /// Null unless SetData saw at least two years; CreateContent skips every subtotal row while
        /// it is null.
        /// </summary>
        protected CashflowRechnung m_cf;

        /// <summary>
        /// No report lines are passed to the base; CreateContent adds the rows itself each time
        /// RenderTable runs.
        /// </summary>
        public RenderCashflow()
            : base(null)
        {
        }

        /// <summary>
        /// Adds a bold, beige subtotal row. The value is formatted as currency unless format is
        /// "percent" or "unitless"; NaN prints as #ERR and negatives turn red. With one year or
        /// none, only an empty value cell is added.
        /// </summary>
        protected void AddResultRow(string title, double value, string format = "currency")
        {
            TableRow row = table.AddRow();
            row.bold = true;
            row.brush = Brushes.Beige;
            row.AddCell(title, false).align = ContentAlignment.MiddleLeft;
            if (Jahresabschluesse().Cast<Jahresabschluss>().ToArray().Length > 1)
            {
                string s;
                numberstyle ns = numberstyle.currency;
                if (format == "percent")
                    ns = numberstyle.Percent;
                if (format == "unitless")
                    ns = numberstyle.unitless;
                double v = value;
                if (double.IsNaN(v))
                    s = "#ERR";
                else
                    s = numberformat.format(v, ns, m_TemplateFormatter.currency, -1, false);
                TableCell cell = row.AddCell(s, false);
                if (v < 0)
                    cell.textcolor = Color.Red;
            }
            else
                row.AddCell();
        }

        /// <summary>
        /// Adds one line item. With at most one year, the value comes from FormatLine on the
        /// template formatter. With more years, it is read from m_cf according to rt and formatted
        /// with the number style the template gives that property. An empty formatcontent1 gives a
        /// blank cell spanning the remaining m_span - 1 columns.
        /// </summary>
        protected void AddRow1(JAConfig.ReportLine kl, PropertyTemplate template, ResultType rt)
        {
            TableCell c;
            TableRow r = table.AddRow();
            r.keeptogether = kl.keeptogether;
            if (!string.IsNullOrEmpty(kl.style))
            {
                // Unknown style names are ignored, and the row keeps the table's defaults.
                TableItem ti = global::Evdavik.Elements.Table.StyleCollection.Get[kl.style];
                if (ti != null)
                    r.CopyProperties(ti);
            }
            var jahre = Jahresabschluesse().Cast<Jahresabschluss>().ToArray();
            m_TemplateFormatter.tmpl = template;
            string s;
            if (kl.empty)
                r.AddCell(" ", false).colspan = m_span;
            else
            {
                s = FormatLine(kl, kl.formatstring, 'L');
                c = r.AddCell(s, false); c.align = ContentAlignment.MiddleLeft;
                if (kl.spanall)
                    c.colspan = m_span;
            }
            if (kl.formatcontent1 == "")
                r.AddCell().colspan = (m_span - 1);
            else
            {
                // Single-year path: jahre[0] must exist, so at least one year is needed here.
                if (jahre.Length <= 1)
                {
                    m_TemplateFormatter.year = jahre[0];
                    s = FormatLine(kl, "{0}", 'V');
                    if (rt == ResultType.NormalValue && 0 < jahre.Length - 2)
                        s = string.Empty;
                    c = r.AddCell(s, false);
                    if (m_TemplateFormatter.cf.lastvalue < 0)
                        c.textcolor = Color.Red;
                }
                else
                {
                    // Multi-year path: the formatter points at the latest year, and the number
                    // style comes from the property's template even when the value shown is a
                    // difference.
                    m_TemplateFormatter.year = jahre[jahre.Length - 1];
                    PropertyValueTemplate ti = m_TemplateFormatter.tmpl.GetTemplate(kl.formatcontent1);
                    numberstyle format = CultureAttributes.NumberStyleFormat(ti);
                    double v;
                    switch (rt)
                    {
                        case ResultType.NormalValue:
                            v = m_cf.Last(kl.formatcontent1);
                            break;
                        case ResultType.DiffValue:
                            v = m_cf.Diff(kl.formatcontent1);
                            break;
                        // Only increases show: a change of -500 becomes 0, while a change of 300
                        // stays 300.
                        case ResultType.MaxDiffValue:
                            v = Math.Max(0, m_cf.Diff(kl.formatcontent1));
                            break;
                        // A rise of 200 in an item such as delta_Vorraete is shown as -200 in red.
                        case ResultType.NegDiffValue:
                            v = -m_cf.Diff(kl.formatcontent1);
                            break;
                        case ResultType.NegNormalValue:
                            v = -m_cf.Last(kl.formatcontent1);
                            break;
                        case ResultType.NegMinDiffValue:
                            v = m_cf.NegAbgeschnDiff(kl.formatcontent1);
                            break;
                        // Any value outside the enum yields NaN, which prints as #ERR.
                        default:
                            v = Double.NaN;
                            break;
                    }
                    s = double.IsNaN(v) ? "#ERR" : numberformat.format(v, format, m_TemplateFormatter.currency, -1, false);
                    c = r.AddCell(s, false);
                    if (v < 0)
                    {
                        c.textcolor = Color.Red;
                    }
                }
            }
        }

        /// <summary>
        /// Writes the translated heading across m_span columns. A second row labels the value
        /// column "Δ" plus the latest year's name when several years are present, or otherwise
        /// shows the single year's name centred.
        /// </summary>
        protected void AddTitleRow()
        {
            TableRow row;
            row = table.AddRow();
            row.AddCell(Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.Geldflussrechnung"], false).colspan = m_span;
            row.CopyProperties(TableStyles.Header);
            row = table.AddRow();
            row.AddCell();
            if (Jahresabschluesse().Length > 1)
                row.AddCell("Δ " + Jahresabschluesse()[Jahresabschluesse().Length - 1].get_ItemObject<string>("bezeichnung"), false);
            else
            {
                TableCell c = row.AddCell(Jahresabschluesse()[0].get_ItemObject<string>("bezeichnung"), false);
                c.align = ContentAlignment.MiddleCenter;
            }
        }

        /// <summary>
        /// Subtotals come straight from CashflowRechnung methods, not from the rows drawn above.
        /// Adding, removing or re-signing a line here therefore changes the table but not any
        /// subtotal. The template is taken from the first year and used for every line.
        /// </summary>
        protected override void CreateContent()
        {
            AddTitleRow();
            PropertyTemplate template = (PropertyTemplate)m_doc.jahre[0].Template;
            AddRow1(new JAConfig.ReportLine("EBITDA", "{0}"), template, ResultType.NormalValue);
            AddRow1(new JAConfig.ReportLine("delta_Sozialkapital_LfrRückstellungen", "{0}"), template, ResultType.MaxDiffValue);
            AddRow1(new JAConfig.ReportLine("Finanzergebnis", "{0}"), template, ResultType.NormalValue);
            AddRow1(new JAConfig.ReportLine("EuESteuern", "{0}"), template, ResultType.NegNormalValue);
            if (m_cf != null)
                AddResultRow("Mittelfluss aus dem Result", m_cf.MittelflussEBIT());

            AddRow1(new JAConfig.ReportLine("delta_Vorraete", "{0}"), template, ResultType.NegDiffValue);
            AddRow1(new JAConfig.ReportLine("delta_LL_Forderungen", "{0}"), template, ResultType.NegDiffValue);
            AddRow1(new JAConfig.ReportLine("delta_sontFord", "{0}"), template, ResultType.NegDiffValue);
            AddRow1(new JAConfig.ReportLine("delta_LL_Verbind", "{0}"), template, ResultType.DiffValue);
            AddRow1(new JAConfig.ReportLine("delta_sonst_Kfr_Verb", "{0}"), template, ResultType.DiffValue);

            if (m_cf != null)
                AddResultRow("Mittelfluss aus laufender Geschäftstätigkeit", m_cf.MittelflussGeschaeft());

            AddRow1(new JAConfig.ReportLine("ZugaengeAV", "{0}"), template, ResultType.NegNormalValue);
            AddRow1(new JAConfig.ReportLine("AbgaengeAV", "{0}"), template, ResultType.NormalValue);
            if (m_cf != null)
                AddResultRow("Mittelfluss aus Investitionsbereich", m_cf.MittelflussInvestition());

            if (m_cf != null)
                AddResultRow("Mittelfluss vor Finanzierungsbereich", m_cf.MittelflussVorFinanzierung());

            AddRow1(new JAConfig.ReportLine("delta_Kapital", "{0}"), template, ResultType.NormalValue);
            AddRow1(new JAConfig.ReportLine("delta_Auschüttung", "{0}"), template, ResultType.NegNormalValue);
            AddRow1(new JAConfig.ReportLine("EinlagenEntnahmen", "{0}"), template, ResultType.NormalValue);
            AddRow1(new JAConfig.ReportLine("delta_Gllsch_Darl", "{0}"), template, ResultType.DiffValue);
            AddRow1(new JAConfig.ReportLine("delta_lgfr_Kredite", "{0}"), template, ResultType.DiffValue);
            AddRow1(new JAConfig.ReportLine("delta_kfr_Kredite", "{0}"), template, ResultType.DiffValue);
            AddRow1(new JAConfig.ReportLine("delta_lfr_Konzernverb", "{0}"), template, ResultType.DiffValue);
            if (m_cf != null)
                AddResultRow("Mittelfluss aus dem Finanzierungsbereich", m_cf.MittelflussAusFinanzierung());

            if (m_cf != null)
                AddResultRow("Mittelfluss aus dem sonstigen betrieblichen & a.o. Bereich", m_cf.MittelflussSonstige());

            if (m_cf != null)
                AddResultRow("Fondsveränderungen", m_cf.Fondsveraenderungen());

            AddRow1(new JAConfig.ReportLine("WPundLiMi", "{0}"), template, ResultType.DiffValue);
        }

        /// <summary>
        /// m_span must be 2 before CreateContent runs, because the title, empty and blank rows take
        /// their colspan from it. Column 0 is narrowed after the rows have been added.
        /// </summary>
        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            table.align = ContentAlignment.TopRight;
            table.CellPadding = (object)1;

            m_span = 2;

            CreateContent();

            table.Columns[0].maxwidth = 380;
            table.Render(r.g);
        }

        /// <summary>
        /// The cash flow compares the last year with the one before it: with three years, indexes 2
        /// and 1 are used and the first year is ignored.
        /// </summary>
        public override void SetData(norlebex.uprofil.JDoc doc)
        {
            base.SetData(doc);
            if (doc.jahre.Length > 1)
                m_cf = new CashflowRechnung((Jahresabschluss)doc.jahre[doc.jahre.Length-1], (Jahresabschluss)doc.jahre[doc.jahre.Length - 2]);
            else
                m_cf = null;
        }
    }
}
