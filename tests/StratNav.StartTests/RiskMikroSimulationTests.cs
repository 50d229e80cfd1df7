using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>A risk's micro-simulation (037 MikroSimulationControl) on its assessment page.</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void RiskAssessment_ShowsTheRisksSimulatedLoss() => F.Run(typeof(StratNavCommandTests), nameof(Mikro_));
		static void Mikro_()
		{
			NewDocumentWithRisks();
			P.Ui(() => { var s = Doc.Risikoinventar().Risiken[0].schaeden[0]; s.haeufigkeit = 1; s.Damage.FixedValue = 1000; });
			RiskPage(1);
			var ewhsw = P.Ui(() => norlebex.Risiken.RisikoBewertungNode.Form.Mikro.EWHSW);
			Assert.Equal(new[] { 1000.0, 1000 }, P.Ui(() => new[] { ewhsw.EW, ewhsw.HSW })); // a loss of 1000 every year
			P.Ui(() => Doc.Risikoinventar().Risiken[0].schaeden[0].Damage.FixedValue = 2000); // the loss edited on the page: the panel follows at once
			Assert.Equal(new[] { 2000.0, 2000 }, P.Ui(() => new[] { ewhsw.EW, ewhsw.HSW }));
		}
	}
}
