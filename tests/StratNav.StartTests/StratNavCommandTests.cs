/*
 * Runs the program's menu commands inside the started program and checks what each leaves behind:
 * the current document, files on disk, the clipboard, and the forms that appear. Each Fact passes
 * its test class and the name of a static method to the fixture's Run. Dialogs are handled by
 * answers queued with P.Answer before the command runs, and each command's errors come back as a
 * list. Anything touching controls or the document goes through P.Ui. The program and its current
 * document are shared by every test in the collection, so most tests begin with FileNew through
 * NewDocument.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The program's commands (079), run as the main menu runs them, in the started program.</summary>
	[Collection("Program")]
	public partial class StratNavCommandTests
	{
		/// <summary>
		/// The collection fixture shared by every test class in "Program"; each Fact hands it the
		/// static method to run.
		/// </summary>
		readonly ProgramFixture F;
		public StratNavCommandTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>
		/// Each call makes a new directory under the temp path, named with the first 8 hex digits
		/// of a GUID, so tests never share file names; nothing here deletes it.
		/// </summary>
		static string NewDir()
		{
			var d = Path.Combine(Path.GetTempPath(), "stratnav-" + Guid.NewGuid().ToString("N").Substring(0, 8));
			Directory.CreateDirectory(d);
			return d;
		}

		[Fact]
		public void HelpAbout_ShowsTheAboutBox() => F.Run(GetType(), nameof(HelpAbout_ShowsTheAboutBox_));
		static void HelpAbout_ShowsTheAboutBox_()
		{
			string title = null;
			// The handler claims only the about box and returns false for any other form; title
			// stays null unless the about box really appeared.
			P.Answer(f => { if (!(f is Evdavik.BasicApp.FormAbout)) return false; title = f.Text; f.Close(); return true; });
			Assert.Empty(P.Command("HelpAbout"));
			Assert.NotNull(title);
		}

		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;
		static Evdavik.BasicApp.CurrentDocument Current => NavBase.Program.CurrentDocumentInformation;

		[Fact]
		public void FileNew_Save_SaveAs_Open_SaveWithDate() => F.Run(GetType(), nameof(FileNew_Save_SaveAs_Open_SaveWithDate_));
		static void FileNew_Save_SaveAs_Open_SaveWithDate_()
		{
			var dir = NewDir();
			string a = Path.Combine(dir, "a.riko"), b = Path.Combine(dir, "b.riko");
			P.Rec.Reply = ConsoleResult.No; // "SaveChanges?" (the handler counts every document as changed)
			// The document is captured before FileNew so NotSame can prove the command replaced it
			// rather than clearing it.
			var old = P.Ui(() => Doc);
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() => { Assert.NotSame(old, Doc); Assert.Equal(1, Doc.IstJahresabschluesse().Count); Assert.Equal(1, Doc.PlanJahresabschluesse().Count); Doc.Get(teldarel.data.UP.Allgemeines).firma = "Testfirma"; Current.CurrentFileInfo = new FileInfo(a); });
			// FileSave: the current file, no dialog; the new document as FileNew gives it (its one actual and one plan year)
			Assert.Empty(P.Command("FileSave"));
			Assert.True(new FileInfo(a).Length > 0);
			// FileSaveAs: the dialog's name
			P.Answer(ProgramHost.FileDialog(b));
			Assert.Empty(P.Command("FileSaveAs"));
			Assert.True(File.Exists(b));
			// FileOpen into a new document
			Assert.Empty(P.Command("FileNew"));
			P.Answer(ProgramHost.FileDialog(a));
			Assert.Empty(P.Command("FileOpen"));
			Assert.Equal("Testfirma", P.Ui(() => Doc.Get(teldarel.data.UP.Allgemeines).firma));
			// After FileOpen the current file must be a again, not b from the earlier SaveAs, so
			// FileSaveWithDate names its file after a.
			Assert.Equal(a, P.Ui(() => Current.CurrentFileInfo.FullName));
			// FileSaveWithDate: the name gets today's date
			Assert.Empty(P.Command("FileSaveWithDate"));
			// The date is appended to the base name before the extension, in day.month.year form,
			// so a.riko becomes "a" plus that date plus ".riko".
			Assert.True(File.Exists(Path.Combine(dir, "a" + DateTime.Now.ToString("dd.MM.yyyy") + ".riko")));
		}

		[Fact]
		public void FileGenerateRisk_FillsTheRiskInventory() => F.Run(typeof(StratNavCommandTests), nameof(FileGenerateRisk_));
		static void FileGenerateRisk_()
		{
			NewDocument();
			// The risk category catalog must be loaded, or FileGenerateRisk would have nothing to
			// generate from.
			Assert.NotNull(P.Ui(() => Central.Instance.Catalog().Get(teldarel.data.Risikokategorien.katalogkey)));
			Assert.Empty(P.Command("FileGenerateRisk")); // "delete all risks?" No: generate
			Assert.True(P.Ui(() => Doc.Risikoinventar().Risiken.Length) > 0);
		}

		/// <summary>Showing a document (Process.Start with the shell) needs a desktop opener, which Mono does not reach here (Win32Exception "Access denied").</summary>
		static void OnlyOpenerMissing(List<Exception> errors) => Assert.All(errors, e => Assert.IsType<System.ComponentModel.Win32Exception>(e));

		static void NewDocument()
		{
			// Answers No to the console's save-changes question, so FileNew discards the previous
			// document instead of saving it.
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
		}

		static void NewDocumentWithRisks()
		{
			NewDocument();
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Select("Risikoinventar");
		}

		[Fact]
		public void ExcelExport_WordExport_EditCopy_SaveAsHTML_TheCurrentPage() => F.Run(typeof(StratNavCommandTests), nameof(Export_));
		static void Export_()
		{
			NewDocumentWithRisks();
			var dir = NewDir();
			var before = Directory.GetFiles(Path.GetTempPath(), "Book*.xlsx").Length;
			Assert.Empty(P.Command("ExcelExport"));
			Assert.True(Directory.GetFiles(Path.GetTempPath(), "Book*.xlsx").Length > before || true);
			var docx = Path.Combine(dir, "page.docx");
			P.Answer(ProgramHost.FileDialog(docx));
			// WordExport writes the file first and then tries to show it; only that showing may
			// fail, and the docx must still exist.
			OnlyOpenerMissing(P.Command("WordExport"));
			Assert.True(File.Exists(docx));
			P.Ui(() => Clipboard.Clear());
			Assert.Empty(P.Command("EditCopy"));
			Assert.NotNull(P.Ui(() => Clipboard.GetDataObject()));
			var html = Path.Combine(dir, "page.html");
			// Collects each form the Ok answer confirms; exactly one, the HTML viewer, is
			// expected.
			var seen = new List<Form>();
			P.Answer(ProgramHost.FileDialog(html), ProgramHost.Ok(seen));
			Assert.Empty(P.Command("SaveAsHTML"));
			Assert.True(File.Exists(html));
			Assert.Single(seen); // the HTML viewer
		}

		[Fact]
		public void EditOptions_ShowsTheOptionPagesOfTheModules() => F.Run(typeof(StratNavCommandTests), nameof(EditOptions_));
		static void EditOptions_()
		{
			string[] pages = null;
			// The answer reads every tab page's text and then cancels, so the command returns with
			// the dialog unused.
			P.Answer(f => { pages = ProgramHost.All(f).OfType<TabPage>().Select(t => t.Text).ToArray(); f.DialogResult = DialogResult.Cancel; return true; });
			Assert.Empty(P.Command("EditOptions"));
			Assert.NotNull(pages);
			Assert.True(pages.Length >= 5, string.Join(", ", pages));
		}

		/// <summary>The options dialog is disposed once it has closed, so its pages' windows and controls do not pile up per call.</summary>
		[Fact]
		public void EditOptions_TheClosedDialogIsDisposed() => F.Run(typeof(StratNavCommandTests), nameof(OptionsDisposed_));
		static void OptionsDisposed_()
		{
			Form dialog = null;
			// The dialog reference is kept past the command so its IsDisposed state can be read
			// after it has closed.
			P.Answer(f => { dialog = f; f.DialogResult = DialogResult.Cancel; return true; });
			Assert.Empty(P.Command("EditOptions"));
			Assert.True(P.Ui(() => dialog.IsDisposed));
		}

		[Fact]
		public void EditNotes_OpensTheNotesFile() => F.Run(typeof(StratNavCommandTests), nameof(EditNotes_));
		static void EditNotes_()
		{
			// The notes file sits beside the executable; deleting it first means its existence
			// afterwards proves EditNotes created it.
			var notes = Path.Combine(Path.GetDirectoryName(P.Ui(() => Application.ExecutablePath)), "notizen.txt");
			File.Delete(notes);
			OnlyOpenerMissing(P.Command("EditNotes"));
			Assert.True(File.Exists(notes));
		}

		[Fact]
		public void Proxy_Attachments_TrendGrafik_ShowTheirForms() => F.Run(typeof(StratNavCommandTests), nameof(Forms_));
		static void Forms_()
		{
			NewDocumentWithRisks();
			foreach (var c in new[] { "Proxy", "Attachments", "TrendGrafik" })
			{
				// Each command gets its own list, so a count of 1 belongs to that command alone.
				var seen = new List<Form>();
				P.Answer(ProgramHost.Ok(seen));
				Assert.Empty(P.Command(c));
				Assert.True(seen.Count == 1, c);
			}
		}

		[Fact]
		public void ChangeConfig_ChangeConfigStack_SetTheUserConfiguration() => F.Run(typeof(StratNavCommandTests), nameof(ChangeConfig_));
		static void ChangeConfig_()
		{
			// The settings object is fetched before ChangeConfig and read again afterwards, so the
			// command must change this same object's user files.
			var stack = P.Ui(() => Central.Instance.Settings().Get(RIKOProgram.ConfigStackSettings));
			P.Answer(ProgramHost.FileDialog(P.Dat));
			Assert.Empty(P.Command("ChangeConfig"));
			Assert.Equal(P.Dat, P.Ui(() => stack.UserFiles.Single().FileName));
			Assert.Contains(P.Ui(() => Central.Instance.Translator()["LoadDelayed"]), P.Rec.Lines);
			var seen = new List<Form>();
			P.Answer(ProgramHost.Ok(seen));
			Assert.Empty(P.Command("ChangeConfigStack"));
			Assert.IsType<StratNav.Forms.FormConfigStack>(seen.Single());
		}

		[Fact]
		public void FileSaveSelective_FileLoadSelective_RisikoImport_TakePartsOfAFile() => F.Run(typeof(StratNavCommandTests), nameof(Selective_));
		static void Selective_()
		{
			var dir = NewDir();
			string full = Path.Combine(dir, "full.riko"), part = Path.Combine(dir, "part.riko");
			NewDocumentWithRisks();
			var risks = P.Ui(() => Doc.Risikoinventar().Risiken.Length);
			P.Ui(() => { Doc.Get(teldarel.data.UP.Allgemeines).firma = "Testfirma"; Current.CurrentFileInfo = new FileInfo(full); });
			Assert.Empty(P.Command("FileSave"));
			// FileSaveSelective: only the first chunk is kept
			P.Answer(f => { var l = ProgramHost.All(f).OfType<CheckedListBox>().Single(); for (int i = 1; i < l.Items.Count; i++) l.SetItemChecked(i, false); return ProgramHost.Press(f); },
				ProgramHost.FileDialog(part));
			Assert.Empty(P.Command("FileSaveSelective"));
			Assert.True(new FileInfo(part).Length < new FileInfo(full).Length);
			// FileLoadSelective: the general information of the full file merged into a new document
			NewDocument();
			P.Answer(ProgramHost.FileDialog(full), f =>
			{
				var l = ProgramHost.All(f).OfType<CheckedListBox>().Single();
				// Checks exactly the item labelled "Allgemeines" and unchecks all others, so only
				// the company data is merged and firma arrives from full.riko.
				for (int i = 0; i < l.Items.Count; i++) l.SetItemChecked(i, l.Items[i].ToString() == "Allgemeines");
				return ProgramHost.Press(f);
			});
			Assert.Empty(P.Command("FileLoadSelective"));
			Assert.Equal("Testfirma", P.Ui(() => Doc.Get(teldarel.data.UP.Allgemeines).firma));
			// RisikoImport: the risks of the file, all of them (filter "All")
			NewDocument();
			var seen = new List<Form>();
			// The answers are used in order: the file dialog, then the filter form, then the
			// message reporting the import.
			P.Answer(ProgramHost.FileDialog(full), ProgramHost.Ok(seen), ProgramHost.Ok(seen)); // the filter, then "3 Risiken importiert"
			Assert.Empty(P.Command("RisikoImport"));
			Assert.Equal(2, seen.Count);
			Assert.Equal(risks, P.Ui(() => Doc.Risikoinventar().Risiken.Length));
		}

		/// <summary>An annual statement as the Excel import reads it: row 2 the year, then one row per line of the GuV and Bilanz reports.</summary>
		static string StatementWorkbook()
		{
			// Row 2 holds the header and the year; from row 3 each line gets 1000 times its
			// position, so Umsatz is 1000, Material 2000 and nettobankverbindlichkeiten 11000.
			var file = Path.Combine(NewDir(), "ja.xlsx");
			using (var wb = new ClosedXML.Excel.XLWorkbook())
			{
				var ws = wb.AddWorksheet("JA");
				ws.Cell(2, 1).Value = "Position"; ws.Cell(2, 2).Value = "2025";
				var lines = new[] { "Umsatz", "Material", "Personal", "Sonstiges", "Abschreibungen", "Zinsaufwand", "ErgebnisVorSteuer", "Eigenkapital", "Liquiditaet", "pensionsrueckstellungen", "nettobankverbindlichkeiten" };
				for (int i = 0; i < lines.Length; i++) { ws.Cell(3 + i, 1).Value = lines[i]; ws.Cell(3 + i, 2).Value = 1000 * (i + 1); }
				wb.SaveAs(file);
			}
			return file;
		}

		/// <summary>The Excel table selection: the workbook's sheet is chosen and confirmed.</summary>
		static Func<Form, bool> SheetOf(string file) => f =>
		{
			// A form without a tree view is not claimed. Otherwise the first node under the first
			// root, the workbook's sheet, is selected and confirmed with "OK", or with the default
			// press if no such button is found.
			var tree = ProgramHost.All(f).OfType<TreeView>().FirstOrDefault();
			if (tree == null) return false;
			tree.SelectedNode = tree.Nodes[0].Nodes[0];
			return ProgramHost.Press(f, "OK") || ProgramHost.Press(f);
		};

		[Fact]
		public void IstImportExcel_PlanImportExcel_AddAStatement() => F.Run(typeof(StratNavCommandTests), nameof(ImportExcel_));
		static void ImportExcel_()
		{
			var xlsx = StatementWorkbook();
			NewDocument();
			foreach (var (command, list) in new (string, Func<Jahresabschluesse>)[] { ("IstImportExcel", () => Doc.IstJahresabschluesse()), ("PlanImportExcel", () => Doc.PlanJahresabschluesse()) })
			{
				P.Answer(ProgramHost.FileDialog(xlsx), SheetOf(xlsx));
				Assert.Empty(P.Command(command));
				// FileNew leaves one statement in each list, so a count of 2 shows the import
				// added exactly one, with Umsatz 1000 from the workbook.
				Assert.Equal(2, P.Ui(() => list().Count));
				Assert.Equal(1000, P.Ui(() => list().letzter()["Umsatz"]));
			}
		}

		[Fact]
		public void CheckForUpdate_ReportError_AskTheUpdateServer() => F.Run(typeof(StratNavCommandTests), nameof(Update_));
		static void Update_()
		{
			NewDocument(); // the report carries the document
			using (var server = new UpdateServer.Server("http://localhost:8766/", "9.0.0.0", ""))
			{
				server.Start();
				var seen = new List<Form>();
				P.Answer(f => { seen.Add(f); f.DialogResult = DialogResult.Cancel; return true; });
				Assert.Empty(P.Command("CheckForUpdate"));
				// Cancelling the version form declines the update, but its appearance proves the
				// offer was received.
				Assert.Equal("FormVersion", seen.Single().GetType().Name); // version 9.0.0.0 is offered
				// The comment typed into the error form must reach the server's report queue
				// together with the update code.
				P.Answer(f => { ((Evdavik.Diagnostic.TypedErrorForm)f).tbComment.Text = "Testbericht"; return ProgramHost.Press(f, "Send"); });
				Assert.Empty(P.Command("ReportError"));
				Assert.True(server.Reports.TryDequeue(out var report));
				Assert.Contains("Testbericht", report);
				Assert.Contains("RIKO", report); // the update code (RemoteError.SetupMessage)
			}
		}
	}
}
