using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ClosedXML.Excel;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The import and report commands of the modules (045 ImportVersicherungen, 052 ImportKredite, 060 RisikoberichtWord), run as the main menu runs them.</summary>
	public partial class StratNavCommandTests
	{
		static string NewFile(string name) => Path.Combine(NewDir(), name);

		[Fact]
		public void ImportVersicherungen_AddsTheInsurancesOfTheSheet() => F.Run(typeof(StratNavCommandTests), nameof(ImportVersicherungen_));
		static void ImportVersicherungen_()
		{
			var xlsx = NewFile("policen.xlsx");
			using (var wb = new XLWorkbook())
			{
				var ws = wb.AddWorksheet("Policen");
				var row = new object[] { "Deckungsumfang", "Versicherungssumme", "Selbstbehalt", "Höchstentschädigung", "Versicherer", "VS-Nr.", "Prämie", "Beginn", "Ende", "Besonderheiten",
					"Feuer", 1000000.0, 5000.0, 2000000.0, "Allianz", "VS-1", 1200.0, new DateTime(2024, 1, 1), new DateTime(2025, 1, 1), "keine",
					"Betriebshaftpflicht", 3000000.0, 2500.0, 6000000.0, "HDI", "VS-2", 800.0, new DateTime(2024, 1, 1), new DateTime(2025, 1, 1), "keine" };
				for (int i = 0; i < row.Length; i++) ws.Cell(1 + i / 10, 1 + i % 10).Value = XLCellValue.FromObject(row[i]);
				wb.SaveAs(xlsx);
			}
			NewDocument();
			// the file button opens the file dialog from the selection form; the first sheet and "Append" stay selected
			P.Answer(f => f.Name == "SelectExcelFileDialog" && ProgramHost.Press(f, "...") && ProgramHost.Press(f, "OK"), ProgramHost.FileDialog(xlsx));
			Assert.Empty(P.Command("ImportVersicherungen"));
			var v = P.Ui(() => Doc.Get(norlebex.Risiken.RI.Versicherungen).items.Single(x => x.police == "Feuer"));
			Assert.Equal("Allianz", v.gesellschaft);
			Assert.Equal(1200.0, v.praemieSng);
			// a liability policy lands in its category (Versicherungskategorien.xml gives "Haftpflicht" its policy types)
			var h = P.Ui(() => Doc.Get(norlebex.Risiken.RI.Versicherungen).items.Single(x => x.police == "Betriebshaftpflicht"));
			Assert.Equal("Haftpflicht", P.Ui(() => norlebex.Risiken.Versicherung.VersicherungExtension.versicherungskategorien.Kategorie(h.kategorie).name));
		}

		[Fact]
		public void ImportKredite_AddsTheCreditsOfTheRange() => F.Run(typeof(StratNavCommandTests), nameof(ImportKredite_));
		static void ImportKredite_()
		{
			// one credit row (columns A..AM) at A3, the start of the range the dialog proposes (A3:AM7)
			var xlsx = NewFile("kredite.xlsx");
			using (var wb = new XLWorkbook())
			{
				var z = Enumerable.Repeat<object>(0.0, 39).ToArray();
				z[0] = "Darlehen A"; z[1] = "Annuität"; z[2] = true; z[3] = false; z[4] = "Firma"; z[5] = 100000.0; z[6] = "USD";
				z[7] = new DateTime(2020, 1, 1); z[8] = "30/360"; z[10] = "%"; z[12] = "%";
				z[14] = new DateTime(2020, 1, 1); z[15] = new DateTime(2024, 12, 31); z[17] = ""; z[18] = "jährlich";
				z[22] = z[25] = z[28] = z[31] = "Festzins"; z[29] = 0.05; z[30] = 1.0;
				z[34] = z[35] = z[36] = false; z[37] = "jährlich"; z[38] = "Hausbank";
				var ws = wb.AddWorksheet("Kredite");
				for (int c = 0; c < z.Length; c++) ws.Cell(3, c + 1).Value = XLCellValue.FromObject(z[c]);
				z[0] = "Darlehen E"; z[5] = 50000.0; z[6] = "EUR"; // a credit in the home currency, which needs no risk factor
				for (int c = 0; c < z.Length; c++) ws.Cell(4, c + 1).Value = XLCellValue.FromObject(z[c]);
				wb.SaveAs(xlsx);
			}
			NewDocument();
			// no workbook open: the file dialog comes first, then the table selection with the file's sheet
			P.Answer(ProgramHost.FileDialog(xlsx), f =>
			{
				var book = ProgramHost.All(f).OfType<TreeView>().SelectMany(t => t.Nodes.Cast<TreeNode>()).FirstOrDefault(n => n.Text == "kredite.xlsx");
				if (book == null) return false;
				book.TreeView.SelectedNode = book.Nodes[0];
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("ImportKredite"));
			var kredite = P.Ui(() => Doc.Get(norlebex.KreditSpiegel.KS.Kredite).kredite.ToList());
			Assert.Equal("EUR", Assert.Single(kredite, x => x.bezeichnung == "Darlehen E").waehrung);
			var k = Assert.Single(kredite, x => x.bezeichnung == "Darlehen A");
			Assert.Equal(100000, k.nominal);
			Assert.Equal("Hausbank", k.bank);
			// the list converts the USD credit with the factor USD before the page "Risikofaktoren" was visited
			var errors = P.Rec.Errors.Count;
			P.Select("Kreditspiegel");
			Assert.Equal(errors, P.Rec.Errors.Count);
		}

		[Fact]
		public void RisikoberichtWord_WritesTheRisksIntoTheReport() => F.Run(typeof(StratNavCommandTests), nameof(RisikoberichtWord_));
		static void RisikoberichtWord_()
		{
			NewDocument();
			Assert.Empty(P.Command("FileGenerateRisk"));
			var risk = P.Ui(() => Doc.Risikoinventar().Risiken[0].titel);
			var template = Path.Combine(P.Dir, "Templates", "Risikobericht.docx");
			var report = NewFile("bericht.docx");
			// "save changes?" No (P.Rec.Reply), then the template and the report's name
			P.Answer(ProgramHost.FileDialog(template), ProgramHost.FileDialog(report));
			var errors = P.Command("RisikoberichtWord");
			Assert.All(errors, e => Assert.IsType<System.ComponentModel.Win32Exception>(e)); // showing the report's folder needs a desktop opener
			using (var word = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(report, false))
				Assert.Contains(risk, word.MainDocumentPart.Document.Body.InnerText);
		}
	}
}
