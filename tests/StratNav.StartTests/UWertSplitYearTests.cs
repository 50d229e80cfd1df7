using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The valuation's detailed calculation, a split year after the plan and growth phase one (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The default detailed calculation and reference result, the free cash flow, with one risk, a loss of 100,000 at p = 0.5, and no sales or costs: the split year's
		/// free cash flow is 0 or the loss after the growth years' tax of 30 %, -70,000. Its risk amount is the loss at the low 5 % end, 70,000 (the high end's is 0).</summary>
		[Fact]
		public void UWert_TheSplitYearsRiskIsTheReferenceResultsLowEnd() => F.Run(GetType(), nameof(SplitRisk95_));
		static void SplitRisk95_()
		{
			NewDocument();
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Ui(() =>
			{
				var risks = Doc.Risikoinventar().Risiken;
				foreach (var r in risks) r.ResetSchaeden();
				var s = risks[0].schaeden[0]; s.haeufigkeit = 0.5; s.Damage.FixedValue = 100000;
				var kr = norlebex.KreditSpiegel.KSSetup.CreateDispo(); Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kr); kr.OnActivate();
			});
			var run = SimulateCommand(400);
			Assert.Null(run.Error);
			Assert.Equal(70000, run.Ergebnisse.Result["RMSplitted", 0, 0].conditionalmw.Value, 0); // "Risikomenge (Splitjahr)", as the valuation reads it
		}
	}
}
