using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>The money-market rate (055 Geldmarktzins, first configuration): the triangle entered on its options page (Extras, Einstellungen)
		/// plus the risk factor EUR12M's expectation of the plan year is the plan year's position "Geldmarktzins".</summary>
		[Fact]
		public void Geldmarktzins_ThePlanYearTakesTheRateOfItsOptionsPage() => F.Run(typeof(StratNavCommandTests), nameof(Geldmarktzins_));
		static void Geldmarktzins_()
		{
			NewDocument();
			P.Ui(() =>
			{
				// EUR12M stays at 2 % (a random walk without noise)
				var eur12m = Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario["EUR12M"];
				eur12m.Chain.Validate(eur12m.Parameter);
				eur12m.Parameter["sigma"] = 0.0;
				eur12m.Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] = 0.02;
			});
			P.Answer(f =>
			{
				var page = ProgramHost.All(f).OfType<TabPage>().First(t => t.Text == "Geldmarktzins");
				((TabControl)page.Parent).SelectedTab = page;
				foreach (var (box, text) in new[] { ("BoxMin", "0"), ("BoxMod", "0,01"), ("BoxMax", "0,02") })
					ProgramHost.All(page).OfType<Evdavik.BaseCtrl.DoubleBox>().Single(b => b.Name == box).Text = text;
				f.ValidateChildren();
				return ProgramHost.Press(f, "OK") || ProgramHost.Press(f);
			});
			Assert.Empty(P.Command("EditOptions"));
			// triangle 0 / 1 % / 2 %: mean 1 %, plus EUR12M's 2 %
			Assert.Equal(0.03, P.Ui(() => Doc.PlanJahresabschluesse().letzter()["Geldmarktzins"]), 6);
		}
	}
}
