/*
 * Format cluster with a single format: every name, and Default as well, returns the format passed
 * to the constructor.
 */
using Evdavik.Formatting;

namespace teldarel.common
{
  public class GenericFormatCluster : INumberFormatCluster
  {

    public GenericFormatCluster(INumberConvertible<double> currency)
    {
      this.m_currency = currency;
    }

    public INumberConvertible<double> this[string name]
    {
      get { return m_currency; }
    }
    public INumberConvertible<double> Default
    {
      get { return m_currency; }
    }
    readonly INumberConvertible<double> m_currency;
  }
}
