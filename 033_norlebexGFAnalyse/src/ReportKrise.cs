/*
 * Report node for the crisis diagnosis.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Erfolgsfaktoren;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using System.Windows.Forms;
using Evdavik.Nodes;
using Evdavik.GFFrame;
using Evdavik.Render;
using Evdavik.Services;
using System.Diagnostics.Contracts;

namespace norlebex.GFAnalyse
{
  [NodeAttribute("ReportKrise", "Krisendiagnose")]
  public class ReportKrise : PrintableRenderedNode
  {
    public ReportKrise()
      : base() {
    }

    public override Paragraph CreateRenderInfo(bool printing) {
      return new Paragraph(new RenderKrise(), this);
    }

    /// <summary>
    /// ri[0] must be the RenderKrise created by CreateRenderInfo. It receives the success-potential
    /// answers, the crisis answers, the first planned annual statement and the document itself.
    /// </summary>
    public override void SetData(Paragraph ri) {
      ((RenderKrise)ri[0]).SetData(m_document.Get<Erfolgspotential>(GFExtension.EP), m_document.Get<Erfolgspotential>(GFKrise.Krise), m_document.PlanJahresabschluesse()[0], m_document); ;
    }

  }
}
