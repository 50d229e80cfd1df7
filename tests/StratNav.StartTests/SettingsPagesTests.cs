using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Evdavik.Elements.Table;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Settings that had no page: a risk's monitoring cycle, the rating fine-tuning (Ctrl+Alt+P), the print options.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A risk's "Überwachung": the cycle picked ("vierteljährlich", 90 days) and the last review's date are the risk's,
		/// kept after save and open, and printed in its risk folder.</summary>
		[Fact]
		public void RiskMonitoring_ThePickedCycleIsKeptAndPrinted() => F.Run(typeof(StratNavCommandTests), nameof(MonitoringCycle_));
		static void MonitoringCycle_()
		{
			NewDocumentWithRisks();
			var risk = RiskPage(3);
			var page = norlebex.Risiken.RisikoUeberwachungNode.Form;
			var file = Path.Combine(NewDir(), "r.riko");
			P.Ui(() =>
			{
				ProgramHost.All(page).OfType<RadioButton>().Single(b => b.Text == "vierteljährlich").PerformClick();
				var date = Find<DateTimePicker>(page);
				date.Checked = true;
				date.Value = new System.DateTime(2026, 11, 30);
				Current.CurrentFileInfo = new FileInfo(file);
			});
			Assert.Empty(P.Command("FileSave")); // writes back the page on screen
			Assert.Empty(P.Command("FileNew"));
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			risk = RiskPage(3);
			Assert.Equal((90, "vierteljährlich"), P.Ui(() => (risk.zyklus, ProgramHost.All(page).OfType<RadioButton>().Single(b => b.Checked).Text)));
			Assert.Contains("Überwachungszyklus vierteljährlich Letzte Überprüfung 30.11.2026", ReportViewerPages.Page(@"Risiken\" + risk.titel));
		}

		/// <summary>Ctrl+Alt+P opens "Rating-Feineinstellung": the computed stretch 0.5 of the financial rating (equity 1,000 without a result: 5) puts its 5 at 1 + (5 - 1) * 0.5 = 3 in "Rating-Cockpit".</summary>
		[Fact]
		public void CtrlAltP_TheFineTuningMovesTheRatingCockpit() => F.Run(typeof(StratNavCommandTests), nameof(RatingTuning_));
		static void RatingTuning_()
		{
			NewDocument();
			P.Ui(() => Doc.IstJahresabschluesse().letzter()["Eigenkapital"] = 1000);
			Assert.Contains("Finanzrating 5 25%", ReportViewerPages.Page("Rating-Cockpit"));
			P.Answer(f =>
			{
				var page = Tab(f, "Rating-Feineinstellung");
				if (page == null) return true;
				ProgramHost.All(page).OfType<HeadedTable>().Single().matrix[3, 3].Value = 0.5f; // Dehnung (berechnet), Finanzrating
				return ProgramHost.Press(f, "OK");
			});
			var key = typeof(Form).GetMethod("ProcessCmdKey", Hidden);
			Assert.True(P.Ui(() => (bool)key.Invoke(P.Window, new object[] { new Message(), System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Alt | System.Windows.Forms.Keys.P })));
			Assert.Contains("Finanzrating 3 25%", ReportViewerPages.Page("Rating-Cockpit"));
		}

		/// <summary>Extras, Einstellungen, "Drucken": risks on single pages start each risk folder on a new page, "Mehrere Seiten" (collated) does not.</summary>
		[Fact]
		public void PrintTab_CollatingRisksChangesTheRiskFolder() => F.Run(typeof(StratNavCommandTests), nameof(PrintCollate_));
		static void PrintCollate_()
		{
			NewDocumentWithRisks();
			RiskPage(-1);
			Assert.True(P.Ui(() => PageStatements().OfType<norlebex.Risiken.RenderRisikoMappe>().Single().ForcePageBreakBefore));
			P.Answer(f =>
			{
				var page = Tab(f, "Drucken");
				if (page == null) return true;
				ProgramHost.All(page).OfType<RadioButton>().Single(b => b.Text == "Mehrere Seiten").PerformClick();
				return ProgramHost.Press(f, "OK");
			});
			try
			{
				Assert.Empty(P.Command("EditOptions"));
				Assert.False(P.Ui(() => PageStatements().OfType<norlebex.Risiken.RenderRisikoMappe>().Single().ForcePageBreakBefore));
			}
			finally { P.Ui(() => Evdavik.Aggr.PrintOptions.CurrentInstance.collaterisk = false); }
		}
	}
}
