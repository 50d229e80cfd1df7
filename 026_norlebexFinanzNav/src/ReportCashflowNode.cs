/*
 * Hosts the cash-flow report for the year-end set on it. SetData finds that year among the
 * manager's periods and, when a previous period exists, builds a tree of the previous and current
 * year. RenderCashflow.SetData reads these as the second-to-last and last year. For the first
 * period the tree holds one year, and the report shows no subtotals. Setting the year through
 * either property re-renders an open form.
 */
using teldarel.data;
using teldarel.uprofil.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using norlebex.uprofil;
using System;
using System.Linq;

namespace norlebex.FinanzNav
{
    [NodeAttribute("CashFlowRechnung", "Cash-Flow-Rechnung")]
    public class ReportCashflowNode : PrintableRenderedNode, IJahresabschlussChild
    {
        private Jahresabschluss m_ja;
        private string m_ID;

        public override Paragraph CreateRenderInfo(bool printing)
        {
            return new Paragraph(new RenderCashflow(), this);
        }
        /// <summary>
        /// Refuses printing only when comment is non-null and the year is the first period or is
        /// not found (index 0 or -1); the reason is written into comment.
        /// </summary>
        public override bool Printable(ref string comment)
        {
            if (comment != null
               && ((JAManager)m_document[JAManager.MemberName]).AllPeriods.IndexOfReference(m_ja) < 1)
            {
                comment = Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.KeinVorjahr"];
                return false;
            }
            return true;
        }
        public override void SetData(Paragraph ri)
        {
            var list = ((JAManager)m_document[JAManager.MemberName]).AllPeriods.ToArray();
            int i = Array.IndexOf(list, m_ja);
            JTree jt;
            if (i > 0)
                jt = new JTree(new Jahresabschluss[] { list[i - 1], m_ja });
            else
                jt = new JTree(m_ja);
            ((RenderCashflow)ri[0]).SetData(new JJdoc(Evdavik.Services._AggrServicesExtension.Currency(m_document), jt, 0, 0));
        }

        private Jahresabschluss Jahresabschluss
        {
            get { return m_ja; }
            set
            {
                m_ja = value;
                if (Form != null)
                    Form.render();
            }
        }
        Jahresabschluss IJahresabschlussChild.Jahresabschluss
        {
            get { return m_ja; }
            set 
            {
                m_ja = value;
                if (Form != null)
                    Form.render();
            }
        }
        string IJahresabschlussChild.JAID
        {
            get { return m_ID; }
            set { m_ID = value; }
        }
    }
}
