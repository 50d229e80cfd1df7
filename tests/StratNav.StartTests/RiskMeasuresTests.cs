using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>A risk's measures page (037 RisikoMassnahme with MassnahmeListe and PraeventiveMassnahme): a new measure's name, its ticked
	/// "Wirkungsweise" and its typed cost (written as typed, so a click on the tree keeps it under Mono) are kept after save and open.</summary>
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
				Find<CheckBox>(page, "Wirkung2").Checked = true; // reduzieren
				Find<TextBox>(Find<norlebex.Risiken.Forms.MassnahmeDetails>(page)).Text = "25000"; // Einführungskosten
				Current.CurrentFileInfo = new FileInfo(file);
			});
			RiskPage(1);
			Assert.Empty(P.Command("FileSave"));
			NewDocument();
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			Assert.Equal(new[] { "Sprinkleranlage|False|True|25000" }, P.Ui(() => Doc.Risikoinventar().Risiken[0].praeventiv.Select(m => $"{m.bezeichnung}|{m.vermeiden}|{m.reduzieren}|{m.Einfuehrungskosten}").ToArray()));
		}

		/// <summary>The summary grid below calls a preventive measure "präventiv" (it tested the editor's type and called every measure "reaktiv").</summary>
		[Fact]
		public void RiskMeasures_SummaryCallsAPreventiveMeasurePreventive() => F.Run(typeof(StratNavCommandTests), nameof(MeasureKind_));
		static void MeasureKind_()
		{
			NewDocumentWithRisks();
			RiskPage(2);
			P.Ui(() => Find<Button>(norlebex.Risiken.RisikoMassnahmeNode.Form, "ButtonNew").PerformClick());
			RiskPage(1);
			RiskPage(2);
			Assert.Equal(new[] { "präventiv" }, P.Ui(() => norlebex.Risiken.RisikoMassnahmeNode.Form.Grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells["Art"].Value).ToArray()));
		}
	}
}
