/*
 * Three tree nodes and a report all work on the ZalnoliaCtrlData held in the document under
 * ZalnoliaCtrlExtension.Data. BeteiligungenNode rebuilds its row table on each ToForm and writes
 * the edited rowset back into data.list on FromForm. FormGraphikNode hands the data to FormGraphik
 * and lets GetData take the axis choices back. BeteiligungsControllingNode and
 * ReportBeteiligungsControlling share Statements and Fill, so screen and print show the same four
 * statements: the holdings table, then one portfolio matrix per axis pair. Fill reaches the
 * statements by index, so it depends on the order Statements builds.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;

namespace norlebex.BeteiligungsControlling
{
    /// <summary>Tree node with the axis choice of the three portfolio charts (FormGraphik).</summary>
    [Node("ZalnoliaCtrlGraphik", "Beteiligungscontrolling Grafik")]
    public class FormGraphikNode : FormNode
    {
        private FormGraphik m_form;

        public override Control control()
        {
            // The form is created on the first call and then kept, so later calls return the same
            // instance with its state.
            return m_form ?? (m_form = new FormGraphik());
        }

        public override void ToForm()
        {
            base.ToForm();
            // Makes sure m_form exists before SetDocument, since ToForm can run before anything
            // has asked for the control.
            control();
            m_form.SetDocument(m_document.Get<ZalnoliaCtrlData>(ZalnoliaCtrlExtension.Data), m_document);
        }

        public override void FromForm()
        {
            base.FromForm();
            // If the form was never created, there are no axis choices to read back.
            if (m_form != null) m_form.GetData();
        }
    }

    /// <summary>Tree node where the holdings are entered: one a row (BeteiligungenRowsetFormatter), the toolbar adds and removes rows.</summary>
    [Node("ZalnoliaCtrlInput", "Beteiligungen")]
    public class BeteiligungenNode : FormNode
    {
        private readonly UserControl m_form = new UserControl();
        private BeteiligungenRowsetFormatter m_rsf;

        public override Control control()
        {
            return m_form;
        }

        public override void ToForm()
        {
            base.ToForm();
            // Built anew for the document's extra columns (a column each).
            var data = m_document.Get<ZalnoliaCtrlData>(ZalnoliaCtrlExtension.Data);
            var table = new HeadedTable { Dock = DockStyle.Fill };
            var tools = new TableTools { Dock = DockStyle.Left };
            // Clearing first drops the table and tools of the previous ToForm, so repeated calls
            // don't stack controls.
            m_form.Controls.Clear();
            m_form.Controls.Add(table);
            m_form.Controls.Add(tools);
            // The formatter is kept so that FromForm can read the rows back.
            m_rsf = new BeteiligungenRowsetFormatter(data.list, table, tools, data.extraslist);
        }

        public override void FromForm()
        {
            base.FromForm();
            // Without an earlier ToForm there is no formatter, and the document keeps its list
            // unchanged.
            if (m_rsf == null) return;
            m_rsf.GetData();
            // The formatter's rowset is cast back to Beteiligungsliste and replaces data.list.
            m_document.Get<ZalnoliaCtrlData>(ZalnoliaCtrlExtension.Data).list = (Beteiligungsliste)m_rsf.Rowset;
        }
    }

    /// <summary>
    /// Tree node showing the holdings table (RenderInput) and the three portfolio matrices with
    /// the axes chosen in FormGraphik.
    /// </summary>
    [Node("ZalnoliaCtrlReport", "Beteiligungscontrolling")]
    public class BeteiligungsControllingNode : PrintableRenderedNode
    {
        public override Paragraph CreateRenderInfo(bool printing)
        {
            return new Paragraph(Statements(printing), this);
        }

        public override void SetData(Paragraph ri)
        {
            Fill(ri, m_document.Get<ZalnoliaCtrlData>(ZalnoliaCtrlExtension.Data));
        }

        public static RenderInfo[] Statements(bool printing)
        {
            // The titles start empty; Fill sets the real ones from the chosen axes.
            return new RenderInfo[] { new RenderInput(), new RenderPortfoliomatrix("", "", "", printing), new RenderPortfoliomatrix("", "", "", printing), new RenderPortfoliomatrix("", "", "", printing) };
        }

        /// <summary>Statement 0 is the table, 1..3 the charts of the axis pairs x1/y1 .. x3/y3.</summary>
        public static void Fill(Paragraph ri, ZalnoliaCtrlData doc)
        {
            ((RenderInput)ri[0]).SetData(doc);
            // axes[i] holds the x and y item indices of chart i+1. For example, x2 = 0 and y2 = 3
            // make the second chart plot item 0 against item 3.
            var axes = new[] { new[] { doc.x1, doc.y1 }, new[] { doc.x2, doc.y2 }, new[] { doc.x3, doc.y3 } };
            var items = doc.GraphicItems;
            // A null holdings array counts as empty, so the charts get no points instead of
            // failing.
            var list = doc.beteiligungen ?? new Beteiligung[0];
            for (int i = 0; i < 3; i++)
            {
                int x = axes[i][0], y = axes[i][1];
                var chart = (RenderPortfoliomatrix)ri[i + 1];
                chart.SetTitle(items[x], items[y], doc.graphicitemformat(x), doc.graphicitemformat(y));
                // Each holding becomes one point, with the value cast to double and then to float
                // for PointF.
                chart.setdata(list.Select(b => new PointF((float)(double)b.GraphicItem(x, doc.extraslist), (float)(double)b.GraphicItem(y, doc.extraslist))).ToArray());
                // The legend names match the points above by index, one per holding.
                chart.SetLegende(list.Select(b => b.Name).ToArray());
            }
        }
    }

    /// <summary>The same statements as printable report "Beteiligungscontrolling".</summary>
    [Report("Beteiligungscontrolling", "Beteiligungscontrolling")]
    public class ReportBeteiligungsControlling : Paragraph
    {
        /// <summary>
        /// Builds the same statements as the node, with the printing flag taken from the creation
        /// arguments.
        /// </summary>
        public ReportBeteiligungsControlling(ParagraphCreationArguments args) : base(BeteiligungsControllingNode.Statements(args.Printing), null) { }

        public override void SetData(Paragraph ri)
        {
            // Filled from the document's data in the same way as the node.
            BeteiligungsControllingNode.Fill(ri, Document.Get<ZalnoliaCtrlData>(ZalnoliaCtrlExtension.Data));
        }
    }
}
