/*
 * Pairs a weight with the name of a contract prototype, both freely settable.
 */
namespace norlebex.Immo
{
  public class ContractOpportunity
  {
    [System.ComponentModel.DisplayName("Gewicht")] public double weight { get;set;}
    [System.ComponentModel.DisplayName("Vertragsvorlage")] public string prototype { get; set; }
  }
}
