using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>A document saved after a run, opened again (File → Open), with the file option "SaveSimResults" on and off.</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void FileOpen_ADocumentSavedAfterARun_ShowsTheRun_NotWithSaveSimResultsOff() => F.Run(typeof(StratNavCommandTests), nameof(SavedRun_));
		static void SavedRun_()
		{
			DocumentWithTwoRisks(true);
			var mw = SimulateCommand(400).Ergebnisse.Result["ErgebnisVorSteuer", 0, 0].mw;
			var page = PageText("Risikocockpit"); // the risks' simulated expected losses
			var options = P.Ui(() => Central.Instance.Get(Sole.Settings).Get<Evdavik.BasicApp.FileHandlingOptions>(Evdavik.BasicApp.FileHandlingOptions.DefaultSettingsName));
			void Option(bool on) => P.Ui(() => { options.SaveSimResults = on; Central.Instance.Get(Sole.Settings).Set(Evdavik.BasicApp.FileHandlingOptions.DefaultSettingsName, options); }); // as the options page "Dateien" stores it
			try
			{
				foreach (var save in new[] { true, false })
				{
					Option(save);
					var file = HoldingCommandTests.SaveAs();
					NewDocument();
					P.Answer(ProgramHost.FileDialog(file));
					Assert.Empty(P.Command("FileOpen"));
					var findings = P.Ui(() => Doc.Get(Evdavik.Aggr.SimResult.Findings));
					if (save) { Assert.Equal(mw, findings.Result["ErgebnisVorSteuer", 0, 0].mw); Assert.Equal(page, PageText("Risikocockpit")); }
					else Assert.Empty(findings.Result); // the opened run was not written again
				}
			}
			finally { Option(true); }
		}
	}
}
