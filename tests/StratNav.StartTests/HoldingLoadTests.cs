using System.IO;
using System.Linq;
using System.Xml;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The holding's subsidiaries (042 HoldingData.Load) in the second configuration.</summary>
	[Collection("Program2")]
	public class HoldingLoadTests
	{
		readonly ProgramFixture2 F;
		public HoldingLoadTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>A subsidiary whose file is no document: each page that reads the subsidiaries reports that it is no document
		/// (the failed read used to keep the file open, so the next page found it locked: "Sharing violation").</summary>
		[Fact]
		public void AFileThatIsNoDocument_EachPageReportsIt() => F.Run(typeof(HoldingLoadTests), nameof(NoDocument_));
		static void NoDocument_()
		{
			TreeWalkTests.DocumentWithData();
			var good = HoldingCommandTests.SaveAs();
			var bad = Path.Combine(Path.GetTempPath(), "keindokument-" + System.Guid.NewGuid().ToString("N").Substring(0, 8) + ".riko");
			File.WriteAllText(bad, "kein Dokument");
			P.Command("FileNew");
			P.Ui(() => ((norlebex.Holding.HoldingData)NavBase.Program.CurrentDocument["VC.Holding"]).affiliates.AddNew().Filename = good);
			P.Ui(() => ((norlebex.Holding.HoldingData)NavBase.Program.CurrentDocument["VC.Holding"]).affiliates.AddNew().Filename = bad);
			foreach (var page in new[] { "Alternativen für Holding", "Risikofaktoren Mix" })
			{
				var errors = P.Rec.Errors.Count;
				P.Select(page);
				var e = P.Rec.Errors.Skip(errors).First();
				while (e.InnerException != null) e = e.InnerException;
				Assert.IsType<XmlException>(e);
			}
		}
	}
}
