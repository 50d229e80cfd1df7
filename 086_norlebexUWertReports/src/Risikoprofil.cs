/*
 * Builds table rows for report panels and assembles the risk-profile valuation report.
 * OutcomeVector turns a sequence-valued outcome into one row: label and symbol cells, then one
 * value cell per element. HeaderLine and HeaderLine2 write header rows styled with
 * TableStyles.Header. The report constructor creates one FormulasRisikoprofil object, shares it
 * among all panels and adds them in display order.
 */
using Evdavik.TimeSeries; // XmlDocFlowParser
using System;
using System.Collections.Generic;
using System.Linq;
// using Evdavik.Communication;
using Evdavik.Aggr;
using Evdavik.Render;
// using Evdavik_Communication;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Documents;
using Evdavik.DropZone;
// using Evdavik.Scripting;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// Zeile für Outcome-Vektoren
    /// </summary>
    public class OutcomeVector : OutcomeLine
    {
        public OutcomeVector(string id) : base(id)
        {
        }

        /// <summary>
        /// Whatever Set stores must leave outcome.value enumerable, because FillRow casts it to a
        /// sequence.
        /// </summary>
        public OutcomeVector(string id, object[] values, params Object[] more) : base(id)
        {
            outcome.Set(values,more);
        }

        public override void FillRow(TableRow row, XmlDocFlowParser parser, INumberFormat<double> format)
        {
            AddCell(row, parser, characteristics.flabel, characteristics.label, characteristics.flags.HasFlag(OutcomeFlags.labelformula), characteristics.flags.HasFlag(OutcomeFlags.labelformat));
            AddCell(row, parser, characteristics.fsymbol, characteristics.symbol, characteristics.flags.HasFlag(OutcomeFlags.symbolformula), characteristics.flags.HasFlag(OutcomeFlags.symbolformat));

            // The non-generic IEnumerable cast accepts any array or collection, including string
            // arrays; each element becomes one value cell.
            object[] values = ((System.Collections.IEnumerable)outcome.value).Cast<object>().ToArray();

            for (int ii = 0; ii < values.Length; ii++)
            {
                string formatstring = characteristics.formatstring;

                // With no format string and a style other than fix, the number format is dropped
                // for this and every later element, so doubles fall back to ToString.
                if (string.IsNullOrEmpty(formatstring) && characteristics.formatname != numberstyle.fix)
                    format = null;

                // A null element leaves text null but still adds a cell, so the row has one value
                // cell per array slot.
                string text = null;
                if (values[ii] != null)
                {
                    // The number format applies first, and only to doubles. Next comes the custom
                    // format string, then ToString. Example: format string 0.0% and value 0.125
                    // with no number format gives 12.5%.
                    if (format != null && values[ii] is double value)
                    {
                        text = format.Format(value, false);
                    }
                    else if (!string.IsNullOrEmpty(formatstring))
                    {
                        text = string.Format("{0:" + formatstring + "}", values[ii]);
                    }
                    else
                    {
                        text = values[ii].ToString();
                    }
                }

                AddCell(row, parser, characteristics.fvalue, text, characteristics.flags.HasFlag(OutcomeFlags.valueformula), characteristics.flags.HasFlag(OutcomeFlags.valueformat)).align = System.Drawing.ContentAlignment.MiddleRight;
            }
        }
    }

    public class HeaderLine : IOutcomeLine
    {
        public readonly string headertext;
        public int colspan { get; set; } = 3;

        public HeaderLine(string text)
        {
            headertext = text;
        }

        public void FillRow(TableRow row, XmlDocFlowParser parser, INumberFormat<double> format)
        {
            row.AddCell(headertext,false).colspan = colspan;
            row.CopyProperties(TableStyles.Header);
        }
    }

    public class HeaderLine2 : IOutcomeLine
    {
        public readonly string headertext;
        public int colspan { get;set; } = 3;

        public HeaderLine2(string text)
        {
            headertext = text;
        }

        public void FillRow(TableRow row, XmlDocFlowParser parser, INumberFormat<double> format)
        {
            // The blank cell spans colspan-1, so the row is still colspan wide: with the default
            // of 3 that is 1 + 2 columns.
            row.AddCell(headertext,false);
            row.AddCell(string.Empty,false).colspan = colspan-1;
            row.CopyProperties(TableStyles.Header);
        }
    }

    [Report("BewertungsreportRisikoprofil", "Bewertungsreport Risikoprofil")]
    public class BewertungsReportRisikoprofil : BewertungsReport
    {
        /// <summary>
        /// Each LineRenderInfo groups the listed panels into one line: parameters first, then
        /// planning structure with the chart. Panel 5 and the plausibility panel follow on their
        /// own lines.
        /// </summary>
        public BewertungsReportRisikoprofil(IDocument doc, int mix) : base(doc, mix)
        {
            FormulasRisikoprofil f = new FormulasRisikoprofil(uw, mix);
            List<RenderInfo> list = new List<RenderInfo>();
            list.Clear();
            list.Add(new RenderOutcomeParameter(new OutcomeReportMarktparameter(uw, f)));
            list.Add(new RenderOutcomeParameter(new OutcomeReportBewertungsparameter(uw, f)));
            Add(new LineRenderInfo(list.ToArray()));
            list.Clear();
            list.Add(new RenderOutcomeParameter(new OutcomeReportPlanungsstruktur(uw, f)));
            list.Add(CreateChart());
            Add(new LineRenderInfo(list.ToArray()));
            Add(new RenderOutcomeParameter(new OutcomeReport5(uw, f)) { InnerFrame = false });
            Add(new RenderOutcomeParameter(new OutcomeReportPlausibilitaet(uw, f)));
        }
    }
}
