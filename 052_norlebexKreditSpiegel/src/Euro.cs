/*
 * Identity exchange rate for euro: both conversions return the amount unchanged, for any year.
 */
namespace norlebex.KreditSpiegel
{
  public class Euro: IKurs
  {
    public double ConvertFromEUR(double amount, int year)
    {
      return amount;
    }

    public double ConvertToEUR(double amount, int year)
    {
      return amount;
    }

    public override string ToString()
    {
      return "EUR";
    }
  }
}
