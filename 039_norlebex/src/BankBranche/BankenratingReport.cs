/*
 * Builds a two-part report paragraph, the bank rating table and then the remarks table, and fills
 * both from the current document's bank rating.
 */
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;
using teldarel.data;

namespace norlebex.BankBranche
{
  /// <summary>
  ///  Bankenrating komplett comite
  /// </summary>
  [ReportAttribute("Bankenrating", "Bankenrating")]
  public class BankenratingReport : Paragraph
  {
    public BankenratingReport()
    {
      Add(new RenderBankenrating());
      Add(new RenderNotizen());
    }

    /// <summary>
    /// Indexes 0 and 1 follow the Add order in the constructor, so reordering either side makes the
    /// casts throw.
    /// </summary>
    public override void SetData(Paragraph ri)
    {
      ((RenderBankenrating)ri[ 0 ]).SetDocument( base.Document );
      ((RenderNotizen)ri[ 1 ]).SetData( base.Document.Get(UP.Bank), BankExtension.bankenfragenkatalog );
    }
  }
}
