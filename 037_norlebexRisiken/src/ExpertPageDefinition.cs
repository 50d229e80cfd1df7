/*
 * Declares an options page whose attribute and base constructor give its key and caption key; each
 * CreatePage call builds a new ExpertPage bound to the given form and document.
 */
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BasicApp;
// using norlebex.Risiken.Properties;

namespace norlebex.Risiken
{
	[OptionsPageAttribute("Expert", "Expertenempfehlung")]
	public class ExpertPageDefinition : OptionsPageDefinition
	{
		public ExpertPageDefinition() : base("Expert", "Expert.Page.Caption")
		{
		}

        public override System.Windows.Forms.UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			return new ExpertPage(form, doc);
		}

	}

}
