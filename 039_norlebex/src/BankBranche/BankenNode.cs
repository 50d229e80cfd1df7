using Evdavik.BaseCtrl;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;

namespace norlebex.BankBranche
{
  [NodeAttribute( "BANKENRATING", "Bankenrating" ), Help("U13.html")]
  public class BankenNode : FragenNode
  {
    /// <summary>
    /// Reads the shared bank catalogue, which is loaded and weight-checked on first use.
    /// </summary>
    protected override Branchenfragenkatalog katalog => BankExtension.bankenfragenkatalog;

    /// <summary>
    /// Binds this node to the bank rating member of the document.
    /// </summary>
    public BankenNode() => memberitem = UP.Bank;
  }
}
