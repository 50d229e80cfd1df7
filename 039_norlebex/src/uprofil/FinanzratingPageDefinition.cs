/*
 * Registers the options page "Finanzrating" with caption key "FR.Caption"; CreatePage returns a
 * new FinanzRatingPage bound to the options form and does not use the document argument.
 */
namespace norlebex.uprofil
{
	using System.Windows.Forms;

	using Evdavik;
	using Evdavik.Elements.Table;
	using Evdavik.Render;
	using Evdavik.Aggr;
	//using Evdavik.Aggr.ColumnTemplates;
	using static Evdavik.Central;
	using Evdavik.Infrastructure.Attributes;
	using Evdavik.Documents;
	using Evdavik.Formatting;
	using Evdavik.BasicApp;

	[OptionsPage("Finanzrating","Finanzrating")]
	public class FinanzratingPageDefinition : OptionsPageDefinition
	{
		public FinanzratingPageDefinition() : base("Finanzrating","FR.Caption")
		{
		}

		public override UserControl CreatePage(IFormOptions form,IDocument doc)
		{
			var page = new FinanzRatingPage(form);

			return page;
		}
	}
}
