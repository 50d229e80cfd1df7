/*
 * Question-tree node for the industry rating that supplies FragenNode with the shared industry
 * catalog and the UP.Branche document member.
 */
using Evdavik.BaseCtrl;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;

namespace norlebex.BankBranche
{
  [NodeAttribute( "BRANCHENRATING", "Branchenrating" ), Help("U11.html")]
  public class BranchenNode : FragenNode
  {
    protected override Branchenfragenkatalog katalog => BrancheExtension.branchenfragenkatalog;

    public BranchenNode() => memberitem = UP.Branche;
  }
}
