/*
 * Builds and draws a table of simulated credit results for a credit document. The rendering
 * framework passes the document in through SetDocument, which wraps it as a KreditDoc, and
 * RenderTable throws if that has not happened yet. RenderTable starts a new table and adds a title
 * row and a header row. When the document has an abort condition, it then adds a row of that
 * condition's probabilities per period. Last comes one block per credit, taken in priority order
 * and built by RenderKredit. Each block looks up per-period simulation results by the credit's
 * position name plus a suffix and formats them as currency or percent.
 */
using Evdavik;
using Evdavik.BaseData;
using Evdavik.DropZone;
using Evdavik.Elements.Chart;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Sim;
using norlebex.Immo.Simulation;
using norlebex.Immo.XConfig;
using norlebex.KreditSpiegel;
using teldarel.common;
using System;
using System.Drawing;
using Evdavik.Elements.Table;
using System.Linq;
using norlebex.Immo.Simulation.ValueProvider;
using Evdavik.Controls;
using System.Xml.Serialization;
using norlebex.Immo.Simulation.Risk;
using Evdavik.Fluctuation;
using Evdavik.Algebra;
using norlebex.Risiken.Portfolio.Analyze;
using norlebex.Immo.Cashflow.Types;
using Evdavik.DropZone.PersonalPlanning;

namespace norlebex.Immo
{
    [Report("ImmoCredits", "Immobilien Kredit Ergebnisse")]
    public class ReportCredits : TableRenderInfo, IRenderDocument
    {
        #region Member

        /// <summary>
        /// Null until IRenderDocument.SetDocument runs; RenderTable depends on it being set first.
        /// </summary>
        KreditDoc m_doc;

        #endregion

        #region Methods

        private BlendPosition[] blen = new BlendPosition[]
            {
                new BlendPosition(Color.Red,0),
                new BlendPosition(Color.Red,0.5f),
                new BlendPosition(Color.Yellow,0.5f),
                new BlendPosition(Color.Green,0.99f),
                new BlendPosition(Color.Green,1),
            };

        /// <summary>
        /// Monetary cells use this format: two decimals with a euro sign. The percent format below
        /// is used for the RFQ, relative expected loss and likeliness cells.
        /// </summary>
        protected currency currency = new currency { name = "currency", digits = 2, exponent = 0, text = "€" };
        protected currency percent = new currency { name = "percent", digits = 1, exponent = -2, text = "", exponenttext = "%" };
        /// <summary>
        /// Adds one block for a credit: a header row of years, then six result rows, each with one
        /// cell per period. The header counts years from the first planning's Stichtag, so a
        /// Stichtag in year Y and MaxPeriods 3 give the columns Y, Y+1 and Y+2.
        /// </summary>
        protected void RenderKredit(string label, string id, Evdavik.Sim.IROFindings sim, double total, double priority)
        {
            var row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.AddCell($"Rang {priority}: {label}").align = ContentAlignment.MiddleLeft;
            for (int end = 0; end < sim.MaxPeriods; end++)
                row.AddCell((m_doc.Planungen[0].Stichtag.AddYears(end)).Year.ToString());

            Result res;
            row = table.AddRow();
            row.CopyProperties(TableStyles.Regular);
            row.AddCell("Restschuld Jahresanfang (bedingt ohne Ausfall)");
            for (int iter = 0; iter < sim.MaxPeriods; iter++)
            {
                // The first three rows read the conditional mean at third index 1; a missing
                // result or a missing conditionalmw leaves the cell null.
                res = sim.Result[id + "_RestMax", iter, 1];
                row.AddCell(res?.conditionalmw == null ? null : currency.format(res.conditionalmw.Value));
            }
            row = table.AddRow();
            row.CopyProperties(TableStyles.Regular);
            row.AddCell("Nicht bedienbar mit Notverkäufen");
            for (int end = 0; end < sim.MaxPeriods; end++)
            {
                res = sim.Result[id + "_Ausfall", end, 1];
                row.AddCell(res?.conditionalmw == null ? null : currency.format(res.conditionalmw.Value));
            }
            row = table.AddRow();
            row.CopyProperties(TableStyles.Regular);
            row.AddCell("Rückführungsquote (RFQ)");
            for (int end = 0; end < sim.MaxPeriods; end++)
            {
                res = sim.Result[id + "_RFQ", end, 1];
                row.AddCell(res?.conditionalmw == null ? null : percent.format(res.conditionalmw.Value));
            }
            row = table.AddRow();
            row.CopyProperties(TableStyles.Regular);
            row.AddCell("Restschuld Jahresende, vor Notverkäufen");
            for (int end = 0; end < sim.MaxPeriods; end++)
            {
                // This row and the two expected-loss rows read mw at third index 0 and put an
                // empty string where there is no result.
                res = sim.Result[id + "_Rest", end, 0];
                row.AddCell(res != null ? currency.format(res.mw) : string.Empty);
            }
            row = table.AddRow();
            row.CopyProperties(TableStyles.Regular);
            row.AddCell("Expected Loss");
            for (int end = 0; end < sim.MaxPeriods; end++)
            {
                // The expected loss is shown only in the last period; earlier columns get empty
                // cells so the value lines up under the final year.
                if (end < sim.MaxPeriods - 1)
                    row.AddCell(string.Empty);
                else
                {
                    res = sim.Result[id + "_ExpectedLoss", end, 0];
                    row.AddCell(res != null ? currency.format(res.mw) : string.Empty);
                }
            }
            row = table.AddRow();
            row.CopyProperties(TableStyles.Regular);
            row.AddCell("relativer Expected Loss");
            for (int end = 0; end < sim.MaxPeriods; end++)
            {
                if (end < sim.MaxPeriods - 1) 
                    row.AddCell(string.Empty);
                else
                {
                    res = sim.Result[id + "_ExpectedLoss", end, 0];
                    // The relative value is the expected loss divided by the credit's total; for
                    // example, 5,000 over 200,000 gives 0.025. A total of zero gives a non-finite
                    // double.
                    row.AddCell(res != null ? percent.format(res.mw / total) : string.Empty);
                }
            }

        }

        /// <summary>
        /// Rebuilds the table on each call. When the document has no Sim, it returns before drawing
        /// anything. When there are no credits, the empty table is still rendered.
        /// </summary>
        public override void RenderTable(RenderLayoutArgs r)
        {
            if (m_doc == null)
                throw new ArgumentNullException("RenderRisikoinventar-data");

            table = new TableDef();
            var sim = m_doc.Sim;
            if (sim == null)
                return;
            if (m_doc.kreditinventar.kredite.Length > 0)
            {
                table.align = ContentAlignment.TopLeft;
                var trans = Central.Instance.Get(Sole.Translator);

                // The title row gets no cells here; only the following header row is flagged
                // isheader.
                var row = table.AddRow();
                row.CopyProperties(TableStyles.Title);

                row = table.AddRow();
                row.CopyProperties(TableStyles.Header);
                row.isheader = true;

                var acparam = m_doc.ACParam;
                if (!acparam.IsAbortEmpty)
                {
                    row = table.AddRow();
                    row.CopyProperties(TableStyles.Regular);
                    row.AddCell(acparam.AbortCondition);
                    // A cell is added only for periods whose likeliness lookup returns a value.
                    for (int start = 0; start < sim.MaxPeriods; start++)
                    {
                        var likeliness = sim.Likeliness[acparam.AbortCondition, start, 0];
                        if (likeliness != null)
                            row.AddCell(percent.format(likeliness.Probability));
                    }
                }

                // CreateStock supplies the credit positions, sorted ascending by Priority so rank
                // 1 comes first.
                foreach (var item in CreditStock.CreateStock(m_doc).OrderBy(x => x.Priority).ToArray())
                {
                    // Positions with priority exactly 1000.0 get no block.
                    if(item.Priority != 1000.0)
                        RenderKredit(item.Label, item.positionname, sim, item.Total, item.Priority);
                }

                TableStyles.DefaultTableFrame(table);
            }
            table.Render(r.g);

        }

        #endregion
        #region Implementation of IRenderDocument

        void IRenderDocument.SetDocument(IDocument doc)
        {
            // The incoming document is cast with as, so a document that is not an IReadonlyDoc
            // reaches KreditDoc as null.
            m_doc = new KreditDoc(doc as IReadonlyDoc);
        }

        #endregion
    }
}
