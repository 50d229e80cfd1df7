using System.Linq;
using System.Windows.Forms;
using ClosedXML.Excel;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The financial navigator's (026 FNav) commands in the third shipped configuration, run as the main menu runs them.</summary>
	[Collection("Program3")]
	public class FNavCommandTests
	{
		readonly ProgramFixture3 F;
		public FNavCommandTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>FNav's OnLoad gives the import commands their handlers (it used to fail before, reading the document's currencies with no document open).</summary>
		[Fact]
		public void IKImportRF_ReplacesTheRiskFactorOfTheRange() => F.Run(typeof(FNavCommandTests), nameof(IKImportRF_));
		static void IKImportRF_()
		{
			var xlsx = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ikrf-" + System.Guid.NewGuid().ToString("N").Substring(0, 8) + ".xlsx");
			using (var wb = new XLWorkbook())
			{
				var ws = wb.AddWorksheet("RF");
				ws.Cell(1, 1).Value = "USD"; ws.Cell(1, 3).Value = "Sigma"; ws.Cell(1, 4).Value = 0.25;
				wb.SaveAs(xlsx);
			}
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Answer(ProgramHost.FileDialog(xlsx), f =>
			{
				var book = ProgramHost.All(f).OfType<TreeView>().SelectMany(t => t.Nodes.Cast<TreeNode>()).FirstOrDefault(n => n.Text == System.IO.Path.GetFileName(xlsx));
				if (book == null) return false;
				book.TreeView.SelectedNode = book.Nodes[0];
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("IKImportRF"));
			var usd = P.Ui(() => NavBase.Program.CurrentDocument.RisikofaktorenInventar().__Faktoren.Single(x => x.id == "USD"));
			Assert.Equal(0.25, usd.Parameter["Sigma"]);
		}
	}
}
