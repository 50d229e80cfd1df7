/*
 * Wraps a document in a UWDocument and renders its statements for one mix (alternative) index.
 * PreRender renders every statement. SetData builds a fresh UWDocument from the current Document
 * and hands it, with the mix, to each statement and each item of a line statement that implements
 * IRenderUW. The mix can be read and set through IAlternativeChild, and CreateChart turns it into
 * a range chart.
 */
using Evdavik.Aggr.Charts;
using Evdavik.Documents;
using Evdavik.Render;
using Evdavik.Services;
namespace norlebex.UWert.Reports {
  public class BewertungsReport : Evdavik.Render.Paragraph, Evdavik.Render.IPreRender, Evdavik.Aggr.IAlternativeChild {
    ChartContent m_cc;
    protected UWDocument uw;
    private int m_mix;


    public BewertungsReport(Evdavik.Documents.IDocument doc, int mix) {
      // Points pre at this instance, whose own PreRender method renders each statement.
      this.pre = this;
      this.AlwaysRecreate = true;
      m_mix = mix;
      uw = new UWDocument(doc);
    }

    public void PreRender(Evdavik.Render.Paragraph r, Evdavik.Render.RenderLayoutArgs rla) {
      for (int i = 0; i < r.Statements().Length; i++) {
        r.Statements()[i].render(rla);
      }
    }

    public override void SetData(Evdavik.Render.Paragraph ri) {
      // Ignores the ri argument and the uw field, building a new wrapper from Document on each
      // call.
      UWDocument uw = new UWDocument(Document);
      foreach (RenderInfo r in this.Statements()) {
        // Looks one level into line statements only: items nested deeper are not reached.
        if (r is LineRenderInfo) {
          foreach (var rr in (r as LineRenderInfo).items) {
            if (rr is IRenderUW) {
              (rr as IRenderUW).SetData(uw, m_mix);
            }
          }
        } else if (r is IRenderUW) {
          (r as IRenderUW).SetData(uw, m_mix);
        }
      }
    }


    int Evdavik.Aggr.IAlternativeChild.Alternative {
      get {
        return m_mix;
      }
      set {
        m_mix = value;
      }
    }

    protected RenderInfo CreateChart() {
      // Keeps the chart content in m_cc.
      m_cc = new RangeChartContent(uw.UWParameter.ergebnisbezug, m_mix);
      m_cc.CreateFormat(this.uw.doc.Culture());
      return new MSChartRenderInfo(m_cc.CreateMSChart(uw.doc));
    }
  }

}
