using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Saving with a new risk's page on screen writes the description typed last (its field not yet left).</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void FileSave_WritesTheTextsOfANewRisksPage() => F.Run(typeof(StratNavCommandTests), nameof(NewRiskTexts_));
		static void NewRiskTexts_()
		{
			NewDocument();
			P.Select("Risiken");
			P.Ui(() => ProgramHost.All(P.Window).OfType<Button>().First(b => b.Visible && b.Text == "Neues Risiko").PerformClick()); // a risk without a field
			var risk = RiskPage(-1);
			var file = Path.Combine(NewDir(), "r.riko");
			P.Ui(() =>
			{
				Find<TextBox>(norlebex.Risiken.RisikoNode.Form, "boxBezeichnung").Text = "Brand im Lager";
				Find<TextBox>(norlebex.Risiken.RisikoNode.Form, "txtWechselwirkungen").Text = "Lieferketten stehen still";
				Current.CurrentFileInfo = new FileInfo(file);
			});
			Assert.Empty(P.Command("FileSave"));
			Assert.Equal(new[] { "Brand im Lager", "Lieferketten stehen still" }, P.Ui(() => new[] { risk.titel, risk.RisikoWechselwirkungen }));
			Assert.Contains("Lieferketten stehen still", File.ReadAllText(file));
		}
	}
}
