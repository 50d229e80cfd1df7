using System.Linq;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>The risk-return profile scales its y axis to its point (ROCE 250 %, outside its starting scale −10 … 30 %) with labels, its x axis keeps its starting scale with a label per step; the Marakon matrix keeps its fixed scale.</summary>
		[Fact]
		public void RRProfil_ScalesToItsPoint_MarakonMatrixKeepsItsScale() => F.Run(typeof(StratNavCommandTests), nameof(RRProfilScale_));
		static void RRProfilScale_()
		{
			DocumentWithTwoRisks(true);
			Assert.Null(SimulateCommand(400).Error);
			P.Select("Risiko-Rendite-Profil");
			var y = P.Ui(() => PageStatements().OfType<norlebex.UWert.Forms.RenderRRProfil>().Single().chart.YAxis);
			Assert.InRange(2.5f, y.minvalue, y.maxvalue);
			Assert.NotEmpty(y.ticklabels);
			var wacc = P.Ui(() => PageStatements().OfType<norlebex.UWert.Forms.RenderRRProfil>().Single().chart.XAxis); // its x axis (WACC) labelled per 5 % step
			Assert.Equal(new[] { "-5 %", "0 %", "5 %", "10 %", "15 %", "20 %" }, wacc.ticklabels.Select(t => t.Value));
			P.Select("Marakon-Matrix");
			var x = P.Ui(() => PageStatements().OfType<norlebex.UWert.Forms.RenderMarakonmatrix>().Single().chart.XAxis);
			Assert.Equal((-0.05f, 0.2f), (x.minvalue, x.maxvalue));
		}
	}
}
