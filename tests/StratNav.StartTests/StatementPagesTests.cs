using System;
using System.IO;
using System.Linq;
using Evdavik.Services;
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

		/// <summary>A favourite of an actual year's GuV page leads to that year's page (each year's page has its own id).</summary>
		[Fact]
		public void StatementPages_AFavouriteLeadsToItsYearsGuV() => F.Run(typeof(StatementPagesTests), nameof(Favourite_));
		static void Favourite_()
		{
			TreeWalkTests.DocumentWithData();
			var (pages, found) = P.Ui(() =>
			{
				var ist = NavBase.Program.CurrentDocument.IstJahresabschluesse();
				ist.Add(ist.CreateJahresabschluss());
				var guv = P.Window.TreeView1.Nodes.Cast<Evdavik.Nodes.FormNode>().SelectMany(n => n.FindChild<norlebex.uprofil.IstGuVNode>(true)).ToArray();
				var favourite = new HistNav.Favorite(guv.Last());
				favourite.Validate(new Evdavik.Nodes.NodeResolver(P.Window.TreeView1, NavBase.Program.CurrentDocument));
				return (guv.Length, ReferenceEquals(favourite.Target, guv.Last()));
			});
			Assert.True(pages > 1);
			Assert.True(found);
		}
	}
}
