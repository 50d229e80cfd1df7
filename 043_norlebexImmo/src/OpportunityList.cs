using System.ComponentModel;

namespace norlebex.Immo
{
  /// <summary>
  /// Named binding list of weighted contract opportunities.
  /// </summary>
  public class OpportunityList : BindingList<ContractOpportunity>
  {
  }
}
