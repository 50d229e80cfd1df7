using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The distributions of 037 (EditPower, EditNormalCF) chosen for a scenario's loss.</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void Simulate_AGammaLossGivesItsMean() => F.Run(typeof(StratNavCommandTests), nameof(GammaLoss_));
		static void GammaLoss_()
		{
			DocumentWithTwoRisks(true);
			P.Ui(() =>
			{
				var risks = Doc.Risikoinventar().Risiken;
				risks[1].ResetSchaeden(); // only the first risk: a gamma loss at p = 1
				var s = risks[0].schaeden[0];
				s.Damage.Picked = "Power";
				var g = (teldarel.data.IllustrateGamma)s.Damage.PickedIllustration;
				g.Alpha = 2; g.Theta = 500;
			});
			var run = SimulateCommand(400);
			Assert.Null(run.Error);
			// pre-tax result 3500 less the mean loss α·θ = 1000; three standard errors of 400 loops are 3 · √2 · 500 / 20 = 106
			Assert.InRange(3500 - run.Ergebnisse.Result["ErgebnisVorSteuer", 0, 0].mw, 850, 1150);
		}
	}
}
