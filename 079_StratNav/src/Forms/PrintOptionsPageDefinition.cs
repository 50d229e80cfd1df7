using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace StratNav.Forms
{
	/// <summary>
	/// Options page "Drucken": the user's print options (PrintOptions: header, footer, risks collated), written back on OK and Apply.
	/// </summary>
	[OptionsPage("Print", "Drucken")]
	public class PrintOptionsPageDefinition : OptionsPageDefinition
	{
		public PrintOptionsPageDefinition() : base("Print", "Print.Caption") { }

		public override UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			return new PrintOptionsPage(form) { po = PrintOptions.CurrentInstance };
		}
	}
}
