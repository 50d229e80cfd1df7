/*
 * Registers an options page with the host through an attribute and a base-class constructor, and
 * creates that page's UserControl when asked. Only the supplied form object is handed to the new
 * RiskExportOptionsForm.
 */
using System.Windows.Forms;

using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace RiskExport.Options
{
	[OptionsPage("Risikobericht", "Risikobericht-Einstellungen")]
	public class RiskExportOptionsDefinition : OptionsPageDefinition
	{
		public RiskExportOptionsDefinition() : base("Risikobericht", "Einstellungen.Risikobericht.Reiter")
		{
		}

		public override UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			return new RiskExportOptionsForm(form);
		}
	}
}
