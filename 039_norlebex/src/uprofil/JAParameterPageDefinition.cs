/*
 * Registers an options page and builds its editor from the document's year-end-closing parameters
 * and currency.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.BasicApp;
using Evdavik.Services;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.uprofil
{
	[OptionsPage("JAParameter", "Jahresabschluss-Parameter")]
	public class JAParameterPageDefinition : OptionsPageDefinition
	{
		public JAParameterPageDefinition() : base("JAParameter", "JA.Pagetitle") { }
		public override UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			return new ParameterPage(form, doc.JAParameter(), doc.Currency());
		}
	}
}
