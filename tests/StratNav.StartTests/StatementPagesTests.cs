using System;
using System.IO;
using System.Linq;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The statement pages (company data, actual and plan years) on a new document and on the same document saved and opened.</summary>
	[Collection("Program")]
	public class StatementPagesTests
	{
		readonly ProgramFixture F;
		public StatementPagesTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void StatementPages_ShowOnANewAndAnOpenedDocument() => F.Run(typeof(StatementPagesTests), nameof(StatementPages_));
		static void StatementPages_()
		{
			TreeWalkTests.DocumentWithData();
			// leaving the company page saves it (its industry list), then the actual and plan years' pages
			foreach (var under in new[] { @"Risikokompass\Allgemeines", @"Risikokompass\Jahresabschlüsse", @"Risikokompass\Planjahre" })
				TreeWalkTests.Walk(under);
			// the plan years are saved and opened as plan years
			var file = Path.Combine(Path.GetTempPath(), "statements-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".riko");
			P.Ui(() => NavBase.Program.CurrentDocumentInformation.CurrentFileInfo = new FileInfo(file));
			Assert.Empty(P.Command("FileSave"));
			P.Command("FileNew");
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			TreeWalkTests.Walk(@"Risikokompass\Planjahre");
		}
	}
}
