using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The embedded resources, configuration data and culture that the pages and commands read.</summary>
	public partial class StratNavCommandTests
	{
		static Control Page() => P.Program.CurrentNode.control();
		static IEnumerable<TreeNode> Nodes(TreeNode n) => new[] { n }.Concat(n.Nodes.Cast<TreeNode>().SelectMany(Nodes));

		[Fact]
		public void RiskFolder_NewFolder_AddsAFolder() => F.Run(typeof(StratNavCommandTests), nameof(NewFolder_));
		static void NewFolder_()
		{
			NewDocumentWithRisks();
			P.Select("Risiken");
			int before = P.Ui(() => P.Program.CurrentNode.Nodes.Count);
			P.Ui(() => ProgramHost.All(Page()).OfType<norlebex.Risiken.Forms.FolderEditControl>().Single().NewFolder.PerformClick());
			Assert.Equal(before + 1, P.Ui(() => P.Program.CurrentNode.Nodes.Count));
		}

		[Fact]
		public void StrategischePositionierung_AndItsMeasuresPageOpen() => F.Run(typeof(StratNavCommandTests), nameof(StraPos_));
		static void StraPos_()
		{
			NewDocument();
			int before = P.Rec.Errors.Count;
			P.Select("Strategische Positionierung");
			// the page, its group pages and the dimensions' measures pages (SPos.Massnahmen)
			var pages = P.Ui(() => Nodes(P.Program.CurrentNode).Where(n => n is norlebex.StraPos.ReportStrategischePositionierungNode || n is norlebex.StraPos.ReportStrategieGruppeNode || n is norlebex.StraPos.RisikoPraeventiveMassnahmenNode)
				.Select(n => ((Evdavik.Nodes.FormNode)n).control()).ToList());
			Assert.All(pages, Assert.NotNull);
			Assert.Contains(pages, c => c is norlebex.StraPos.forms.RisikoPraeventiveMassnahme);
			Assert.Equal(before, P.Rec.Errors.Count);
		}

		[Fact]
		public void TrendGrafik_OffersThePlanPositions() => F.Run(typeof(StratNavCommandTests), nameof(TrendPositions_));
		static void TrendPositions_()
		{
			NewDocument();
			int items = -1;
			P.Answer(f => { items = ProgramHost.All(f).OfType<ListView>().Single().Items.Count; f.DialogResult = DialogResult.Cancel; return true; });
			Assert.Empty(P.Command("TrendGrafik"));
			Assert.True(items > 0);
		}

		[Fact]
		public void Amounts_AreFormattedInTheCultureOfTheConfiguration() => F.Run(typeof(StratNavCommandTests), nameof(Culture_));
		static void Culture_()
		{
			NewDocument();
			Assert.Equal("1.234,50 €", P.Ui(() => ((teldarel.common.currency)Doc.Get(Evdavik.Aggr.Allg.CURRENCY)).Format(1234.5)));
		}
	}
}
