using System.Windows.Forms;
using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace StratNav.Forms
{
	/// <summary>
	/// Options page "Allgemein": the user's general options (GeneralOptions), written back on OK and Apply.
	/// </summary>
	[OptionsPage("General", "Allgemein")]
	public class GeneralOptionsPageDefinition : OptionsPageDefinition
	{
		public GeneralOptionsPageDefinition() : base("General", "General.Page") { }

		public override UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			return new GeneralOptionsPage(form);
		}
	}
}
