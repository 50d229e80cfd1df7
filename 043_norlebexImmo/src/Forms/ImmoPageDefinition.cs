/*
 * Declares an options page with the key "ImmoPage" and caption "Immobilien", and builds a new
 * ImmoPage control for the given form and document on request.
 */
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseData;

namespace norlebex.Immo.Forms
{
	[OptionsPage("ImmoPage", "Immobilien")]
	public class ImmoPageDefinition : Evdavik.BasicApp.OptionsPageDefinition
	{
		public ImmoPageDefinition() : base("ImmoPage", "Immobilien") { }

		public override UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			return new ImmoPage(form, doc);
		}
	}
}
