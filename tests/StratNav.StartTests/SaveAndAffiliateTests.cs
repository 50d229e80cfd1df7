using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Saving the document after the options' cost and efficiency pages, and the online report of an error.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>Passes reports on, but drops one made within more than four (a report that reports its own failure
		/// would recurse until the stack overflows, which ends the test process).</summary>
		class Guard : IErrorHandler
		{
			public IErrorHandler Inner;
			int m_depth;
			public void ReportError(Exception ex)
			{
				if (m_depth == 4) return;
				m_depth++;
				try { Inner.ReportError(ex); } finally { m_depth--; }
			}
		}

		// the options' pages "Kostenstruktur" and "Wirkungsgrade" make the risk factors; cancelled, the document still saves.
		// A failure while the online report writes the document (a factor without its values) is shown, the error reported once.
		[Fact]
		public void EditOptions_CostPagesCancelled_TheDocumentSaves_AReportsFailureIsNotReportedAgain() => F.Run(typeof(StratNavCommandTests), nameof(OptionsCancel_));
		static void OptionsCancel_()
		{
			NewDocument();
			P.Answer(f =>
			{
				var tabs = ProgramHost.All(f).OfType<TabControl>().First();
				foreach (var t in tabs.TabPages.Cast<TabPage>().Where(t => t.Text == "Kostenstruktur" || t.Text == "Wirkungsgrade").ToList()) { tabs.SelectedTab = t; Application.DoEvents(); }
				return ProgramHost.Press(f, "Abbrechen");
			});
			Assert.Empty(P.Command("EditOptions"));
			P.Ui(() => Current.CurrentFileInfo = new FileInfo(Path.Combine(NewDir(), "o.riko")));
			Assert.Empty(P.Command("FileSave"));

			P.Ui(() => Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario.faktoren[0].Parameter.Clear());
			using (var server = new UpdateServer.Server("http://localhost:8766/", "9.0.0.0", ""))
			{
				server.Start();
				var lines = P.Ui(() => P.Rec.Lines.Count);
				P.Ui(() => { RemoteError.EnableRemoteErrorReporting = true; Central.Instance.Set<IErrorHandler>(Sole.ErrorHandler, new Guard { Inner = Central.Instance.ErrorHandler() }); });
				try
				{
					P.Answer(f => f is Evdavik.Diagnostic.TypedErrorForm && ProgramHost.Press(f, "Send"));
					P.Command("FireError");
				}
				finally { P.Ui(() => { Central.Instance.Set(Sole.ErrorHandler, ((Guard)Central.Instance.ErrorHandler()).Inner); RemoteError.EnableRemoteErrorReporting = false; }); }
				Assert.True(server.Reports.TryDequeue(out var report));
				Assert.Contains("NullReferenceException", report);
				Assert.False(server.Reports.TryDequeue(out _));
				Assert.Contains(P.Ui(() => P.Rec.Lines.Skip(lines).ToList()), l => l.Contains("not in ParameterSet"));
			}
		}
	}

	/// <summary>The subsidiaries on the page "Tochterunternehmen" of the second configuration.</summary>
	[Collection("Program2")]
	public class AffiliateFileTests
	{
		readonly ProgramFixture2 F;
		public AffiliateFileTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		// a file that is no document gives the reading error, as File → Open does, and is not added; the good one shows
		[Fact]
		public void AddingAFileThatIsNoDocument_GivesTheReadingError_TheGoodSubsidiaryShows() => F.Run(typeof(AffiliateFileTests), nameof(NoDocument_));
		static void NoDocument_()
		{
			TreeWalkTests.DocumentWithData();
			var good = HoldingCommandTests.SaveAs();
			var bad = Path.Combine(Path.GetTempPath(), "keindokument-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".riko");
			File.WriteAllText(bad, "kein Dokument");
			P.Command("FileNew");
			P.Select("Tochterunternehmen");
			var errors = P.Rec.Errors.Count;
			foreach (var file in new[] { good, bad })
			{
				P.Answer(ProgramHost.FileDialog(file));
				P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Button>().Single(b => b.Text == "Hinzufügen").PerformClick());
			}
			var e = P.Rec.Errors.Skip(errors).Single();
			Assert.Equal("Lesefehler in Datei " + bad, e.Message);
			Assert.Equal(new[] { good }, P.Ui(() => ((norlebex.Holding.HoldingData)NavBase.Program.CurrentDocument["VC.Holding"]).affiliates.Select(a => a.Filename).ToArray()));
			P.Select("Alternativen für Holding");
			Assert.Equal(Path.GetFileNameWithoutExtension(good), P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single().Rows[0].Cells[0].Value));
			Assert.Equal(errors + 1, P.Rec.Errors.Count);
		}
	}
}
