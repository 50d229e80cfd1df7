/*
 * Runs a simulation, then saves and reopens the document twice, first with the option
 * "Simulationsergebnisse speichern" on and then off, and checks that the reopened document brings
 * back the run's findings and cockpit page only when it is on. The local Option helper sets that
 * row through the options dialog, and the finally block switches it back on for later tests.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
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
			// 400 loops keep the run short; this mean is later compared exactly, so the reopened
			// findings must match the run's own.
			var mw = SimulateCommand(400).Ergebnisse.Result["ErgebnisVorSteuer", 0, 0].mw;
			var page = PageText("Risikocockpit"); // the risks' simulated expected losses
			void Option(bool on) // Extras -> Einstellungen, "Dateien": the row "Simulationsergebnisse speichern", OK
			{
				GridItem row = null;
				P.Answer(f =>
				{
					var tabs = ProgramHost.All(f).OfType<TabControl>().First();
					tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().Single(t => t.Text == "Dateien");
					Application.DoEvents();
					var grid = ProgramHost.All(tabs.SelectedTab).OfType<PropertyGrid>().Single();
					GridItem root = grid.SelectedGridItem;
					while (root.Parent != null) root = root.Parent;
					row = Rows(root).FirstOrDefault(r => r.Label == "Simulationsergebnisse speichern");
					row?.PropertyDescriptor.SetValue(grid.SelectedObject, on);
					return ProgramHost.Press(f);
				});
				Assert.Empty(P.Command("EditOptions"));
				// Checked after the command rather than inside the dialog handler, so a missing
				// row fails the test here.
				Assert.NotNull(row);
			}
			try
			{
				foreach (var save in new[] { true, false })
				{
					Option(save);
					var file = HoldingCommandTests.SaveAs();
					// Replaces the current document, so the findings checked below can only come
					// from the opened file.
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

		/// <summary>
		/// Depth-first, with each row listed before its child rows.
		/// </summary>
		static IEnumerable<GridItem> Rows(GridItem item) => item.GridItems.Cast<GridItem>().SelectMany(r => new[] { r }.Concat(Rows(r)));
	}
}
