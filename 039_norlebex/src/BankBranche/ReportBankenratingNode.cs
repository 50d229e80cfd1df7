/*
 * Tree node that prints the bank rating report, the rating chart followed by its remarks.
 * OnSetDocument caches the document's bank rating. Printable uses it to decide whether printing is
 * possible, and SetData passes it with the bank catalog to the remarks part.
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
  [NodeAttribute("REPORTBANKENRATING", "Report Bankenrating"), Help("U14.html")]
  public class ReportBankenratingNode : PrintableRenderedNode
  {
    private rating rating;

    public override Paragraph CreateRenderInfo( bool printing )
    {
      return new Paragraph( new RenderInfo[] { new RenderBankenrating(), new RenderNotizen() }, this );
    }

    protected override void OnSetDocument()
    {
      base.OnSetDocument();
      // Printable and SetData read this cached rating, so both depend on this having run.
      rating = m_document.Get(UP.Bank);
    }

    public override bool Printable( ref string comment )
    {
      // A null comment means the caller wants only the result and no explanation.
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

      // An incomplete rating still prints, and only a rating with no answers is refused.
      return rating.items.Any();
    }

    /// <summary>
    /// ri must come from CreateRenderInfo, whose array order puts the chart at index 0 and the
    /// remarks at index 1.
    /// </summary>
    public override void SetData(Paragraph ri)
    {
      ((RenderBankenrating)ri[ 0 ]).SetDocument( m_document );
      ((RenderNotizen)ri[ 1 ]).SetData( rating, BankExtension.bankenfragenkatalog );
    }
  }
}
