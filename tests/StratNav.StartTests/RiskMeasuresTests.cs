using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>A risk's measures page (037 RisikoMassnahme with MassnahmeListe and PraeventiveMassnahme).</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void RiskMeasures_AddedMeasureIsKeptAfterSaveAndOpen() => F.Run(typeof(StratNavCommandTests), nameof(NewMeasure_));
		static void NewMeasure_()
		{
			NewDocumentWithRisks();
			RiskPage(2);
			var file = Path.Combine(NewDir(), "m.riko");
			P.Ui(() =>
			{
				var page = norlebex.Risiken.RisikoMassnahmeNode.Form;
				Find<Button>(page, "ButtonNew").PerformClick();
				Find<TextBox>(page, "Bezeichnung").Text = "Sprinkleranlage";
				Current.CurrentFileInfo = new FileInfo(file);
			});
			Assert.Empty(P.Command("FileSave"));
			NewDocument();
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			Assert.Equal(new[] { "Sprinkleranlage" }, P.Ui(() => Doc.Risikoinventar().Risiken[0].praeventiv.Select(m => m.bezeichnung).ToArray()));
		}
	}
}
