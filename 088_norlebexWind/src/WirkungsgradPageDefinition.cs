using System.Windows.Forms;
using Evdavik.Alg;
using Evdavik.Controls.Forms;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Controls.Components;
using norlebex.Risikofaktor;
using Evdavik.BaseData;
using Evdavik.BasicApp;
using Evdavik.Algebra;
using Evdavik.Persistence;


namespace norlebex.Wind
{
	/// <summary>
	/// Options page for efficiencies; page key and title must match the base constructor arguments.
	/// </summary>
	[OptionsPageAttribute("WindEfficiency", "Wirkungsgrade")]
	public class WirkungsgradPageDefinition : OptionsPageDefinition
	{
		public WirkungsgradPageDefinition()
			: base("WindEfficiency", "Wirkungsgrade")
		{ }

		override public UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			// Reads the wind park stored under "NORLEBEX.Wind"; the cast throws if another type is
			// stored there.
			var RFI = doc.Get<Risikofaktor.Faktoreninventar>(RF.RFI);
			return new WirkungsgradDefPage(form, (Windpark)doc["NORLEBEX.Wind"], RFI);
		}
	}
}
