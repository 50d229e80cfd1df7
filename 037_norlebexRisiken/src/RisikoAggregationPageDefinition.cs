/*
 * Registers a Risikoaggregation page in the SimOptions options group, which creates a
 * RisikoAggregationPage for the options form.
 */
using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using System.Windows.Forms;
namespace norlebex.Risiken
{
  [OptionsPage("SimOptions", "Risikoaggregation")]
  public class RisikoAggregationPageDefinition : OptionsPageDefinition
  {
    public RisikoAggregationPageDefinition() : base("SimOptions", "Page.Caption")
    {
    }

    public override UserControl CreatePage(IFormOptions form, IDocument doc)
    {
      // Each call creates a new page, built from the form alone.
      return new RisikoAggregationPage(form);
    }
  }
}
