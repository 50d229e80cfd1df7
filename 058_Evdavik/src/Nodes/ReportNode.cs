/*
 * Generic report viewer whose Report attribute names a paragraph definition. GetReport builds from
 * that definition when it is found and otherwise from CreateRenderInfo, throwing if neither yields
 * anything.
 */
using System;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.BaseCtrl;
using Evdavik.Nodes;

namespace Evdavik.Nodes
{
    [Help("RU1.html")]
    [Node("Reportviewer", "Reportviewer", Category = "Generic")]
    public class ReportNode : PrintableRenderedNode
    {
        public string Report
        {
            get { return GetAttribute("Report")?.ToString(); }
            // Clearing m_created makes the next Form access or ToForm rebuild the report under the
            // new name.
            set { SetAttribute("Report", value); m_created = false; }
        }

        public override Report GetReport(ParagraphCreationArguments args)
        {
            Evdavik.Render.ParagraphDefinition nd = null;
            if (!string.IsNullOrEmpty(this.Report))
                nd = Evdavik.Render.Paragraphs.GetItem(this.Report);
            if (nd != null)
                return SendReport(new Report(nd.CreateParagraph(args)));
            else
            {
                var ri = this.CreateRenderInfo(args.Printing);
                // Also reached when Report is empty, so the message may show no name.
                if (ri == null)
                    throw new InvalidOperationException("Report " + this.Report + " existiert nicht");
                return SendReport(new Render.Report(ri));
            }
        }

        public override void SetData(Paragraph ri)
        {
        }
    }
}
