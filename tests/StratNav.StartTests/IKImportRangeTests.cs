using System.IO;
using System.Linq;
using System.Windows.Forms;
using ClosedXML.Excel;
using Evdavik;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>FNav's risk-factor import (026 IKImport.RF) in the third configuration with a range the workbook cannot give.</summary>
	[Collection("Program3")]
	public class IKImportRangeTests
	{
		readonly ProgramFixture3 F;
		public IKImportRangeTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>"A1-H30" typed as the cell range: the dialog reports "Ungültiger Zellbereich." and the import reads nothing (no error).</summary>
		[Fact]
		public void IKImportRF_AnInvalidRangeImportsNothing() => F.Run(typeof(IKImportRangeTests), nameof(InvalidRange_));
		static void InvalidRange_()
		{
			var xlsx = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ikrange-" + System.Guid.NewGuid().ToString("N").Substring(0, 8))).FullName, "rf.xlsx");
			using (var wb = new XLWorkbook()) { wb.AddWorksheet("RF").Cell(1, 1).Value = "USD"; wb.SaveAs(xlsx); }
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			var lines = P.Rec.Lines.Count;
			P.Answer(ProgramHost.FileDialog(xlsx), f =>
			{
				if (!(f is Evdavik.ExcImport.SelectExcelTable t)) return false;
				var tree = ProgramHost.All(f).OfType<TreeView>().First();
				tree.SelectedNode = tree.Nodes[0].Nodes[0];
				t.Range.Text = "A1-H30";
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("IKImportRF"));
			Assert.Contains("Ungültiger Zellbereich.", P.Rec.Lines.Skip(lines));
		}
	}
}
