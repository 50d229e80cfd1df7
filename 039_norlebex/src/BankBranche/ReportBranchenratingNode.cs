/*
 * Tree node that prints the industry rating report, the rating chart followed by its remarks.
 * OnSetDocument caches the document's UP.Branche rating. Printable uses it to decide whether
 * printing is possible, and SetData passes it with the industry catalog to the remarks part.
 */
using System.Linq;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.BankBranche
{
  [NodeAttribute("REPORTBRANCHENRATING", "Report Branchenrating"), Help("U12.html")]
  public class ReportBranchenratingNode : PrintableRenderedNode
  {
    private rating rating;

    public override Paragraph CreateRenderInfo(bool printing)
    {
      return new Paragraph( new RenderInfo[] { new RenderBranchenrating(), new RenderNotizen() }, this );
    }

    protected override void OnSetDocument()
    {
      base.OnSetDocument();
      // Printable and SetData read this cached rating, so they depend on this having run.
      rating = m_document.Get(UP.Branche);
    }

    public override bool Printable(ref string comment)
    {
      // When the caller passes a null comment, no explanation is produced and only the result is
      // computed.
      if (comment != null)
      {
        if (rating.items.Any()) {
          foreach (branchenantwort a in rating.items)
            if (a.antwort < 0) {
              comment = Central.Instance.Translator()[ "BB.Incomplete" ];
              break;
            }
        }
        else 
          comment = Central.Instance.Translator()[ "BB.Empty" ];
      }

      // An incomplete rating still prints, and only a rating without answers returns false.
      return rating.items.Any();
    }

    /// <summary>
    /// The indexes match the array order in CreateRenderInfo: the chart is at index 0 and the
    /// remarks at index 1.
    /// </summary>
    public override void SetData(Paragraph ri)
    {
      ((RenderBranchenrating)ri[ 0 ]).SetDocument( base.Document );
      ((RenderNotizen)ri[ 1 ]).SetData( rating, BrancheExtension.branchenfragenkatalog );
    }
  }
}
