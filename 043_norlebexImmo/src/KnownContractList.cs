/*
 * Defines a draft contract with integer durations and a contractor field, plus a bindable list of
 * known contracts.
 */
using System.ComponentModel;

namespace norlebex.Immo
{
  public sealed class DraftContract
  {
    public int Vertragslaufzeit{get;set;}
    public int Optionslaufzeit { get; set; }
    public int Optionsanzahl { get; set; }
    public int LeerstandsDauer { get; set; }
    public string contractor;
  }
  
  public class KnownContractList : BindingList<KnownContract>
  {
  }
}
