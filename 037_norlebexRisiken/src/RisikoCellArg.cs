/*
 * Bundles what a risk cell uses when it renders: report, currency converter and document, all
 * fixed at construction, plus a settable legend and check flag.
 */
using Evdavik.Documents;
using Evdavik.Formatting;
using teldarel.data;

namespace norlebex.Risiken
{
  public class RisikoCellArg
  {
    public RenderRisikoBericht bericht { get; }

    public RisikoLegende rl { get; set; }

    public INumberConvertible<double> currency { get; }

    public IReadonlyDoc doc { get; }

    public bool check { get; set; }

    /// <summary>
    /// rl and check are not set here, so they stay null and false until assigned.
    /// </summary>
    public RisikoCellArg(
      RenderRisikoBericht bericht,
      INumberConvertible<double> currency,
      IReadonlyDoc doc)
    {
      this.bericht = bericht;
      this.currency = currency;
      this.doc = doc;
    }
  }
}
