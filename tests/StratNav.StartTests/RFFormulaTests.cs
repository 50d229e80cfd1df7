using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>A formula typed on a fresh document's "Anwenderdefinierte Risikofaktoren" (the factor pages not opened before).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A new factor F3 "Dreifachzins" (a new row of the page's grid), the formula typed into its box and "Test": the error shown.</summary>
		static string TypedFormula(string formula)
		{
			NewDocument();
			P.Ui(() => Doc.RFUserdefined().udfaktoren.Add(new Evdavik.TimeSeries.RFDef { ID = "F3", label = "Dreifachzins" }));
			P.Select("Anwenderdefinierte Risikofaktoren");
			return P.Ui(() =>
			{
				var grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().First();
				grid.CurrentCell = grid.Rows[0].Cells[0];
				var editor = ProgramHost.All(P.Program.CurrentNode.control()).OfType<Evdavik.Risikofaktor.FormRFFormula>().Single();
				ProgramHost.All(editor).OfType<TextBox>().Single().Focus();
				ProgramHost.TypeKeys(formula);
				ProgramHost.All(editor).OfType<Button>().Single(b => b.Text == "Test").PerformClick();
				return ProgramHost.All(editor).OfType<Label>().Single(l => l.Name == "boxError").Text;
			});
		}

		static Evdavik.TimeSeries.Risikofaktor Factor(string id) => Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario[id];
		static string F3Formula() => P.Ui(() => (string)Factor("F3").Parameter["Formula", Evdavik.TimeSeries.ParamType.String]);

		/// <summary>"3*Zinssatz" is stored: F3's expected values are three times the rate's (a start value of 3 %, given after; the rate read first draws both anew).</summary>
		[Fact]
		public void RFFormula_TypedOnAFreshDocumentIsStored() => F.Run(typeof(StratNavCommandTests), nameof(FreshFormula_));
		static void FreshFormula_()
		{
			Assert.Equal("", TypedFormula("3*Zinssatz"));
			Assert.NotEqual("", F3Formula());
			P.Ui(() => Factor("Zins").Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] = 0.03);
			var ew = P.Ui(() => new[] { "Zins", "F3" }.Select(id => Enumerable.Range(0, 3).Select(y => Factor(id).Erwartungswert(y)).ToArray()).ToArray());
			Assert.InRange(ew[0][0], 0.02, 0.04);
			for (int y = 0; y < 3; y++) Assert.Equal(3 * ew[0][y], ew[1][y], 9);
		}

		/// <summary>"3*Zinz" (no factor's label) shows its translation's error and stores nothing.</summary>
		[Fact]
		public void RFFormula_ALabelThatIsNoFactorShowsItsError() => F.Run(typeof(StratNavCommandTests), nameof(NoFactorFormula_));
		static void NoFactorFormula_()
		{
			Assert.Contains("Zinz", TypedFormula("3*Zinz"));
			Assert.Equal("", F3Formula());
		}
	}
}
