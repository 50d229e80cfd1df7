namespace norlebex.Immo
{
  /// <summary>
  /// One weighted choice of a contract prototype, referred to by its name.
  /// </summary>
  public class ContractOpportunity
  {
    public double weight { get;set;}
    public string prototype { get; set; }
  }
}
