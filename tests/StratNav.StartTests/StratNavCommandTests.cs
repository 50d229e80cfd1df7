using System;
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
	public class StratNavCommandTests
	{
		readonly ProgramFixture F;
		public StratNavCommandTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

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
			P.Answer(f => { if (!(f is Evdavik.BasicApp.FormAbout)) return false; title = f.Text; f.Close(); return true; });
			Assert.Empty(P.Command("HelpAbout"));
			Assert.NotNull(title);
		}

		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;
		static Evdavik.BasicApp.CurrentDocument Current => NavBase.Program.CurrentDocumentInformation;

		/// <summary>One actual and one planned year, as a document has after the first import (valuation needs both).</summary>
		static void AddYears()
		{
			foreach (var list in new[] { Doc.IstJahresabschluesse(), Doc.PlanJahresabschluesse() })
			{
				var ja = list.CreateJahresabschluss();
				ja.enddate = new DateTime(list == Doc.IstJahresabschluesse() ? 2024 : 2025, 12, 31);
				list.Add(ja);
			}
		}

		[Fact]
		public void FileNew_Save_SaveAs_Open_SaveWithDate() => F.Run(GetType(), nameof(FileNew_Save_SaveAs_Open_SaveWithDate_));
		static void FileNew_Save_SaveAs_Open_SaveWithDate_()
		{
			var dir = NewDir();
			string a = Path.Combine(dir, "a.riko"), b = Path.Combine(dir, "b.riko");
			P.Rec.Reply = ConsoleResult.No; // "SaveChanges?" (the handler counts every document as changed)
			var old = P.Ui(() => Doc);
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() => { Assert.NotSame(old, Doc); AddYears(); Doc.Get(teldarel.data.UP.Allgemeines).firma = "Testfirma"; Current.CurrentFileInfo = new FileInfo(a); });
			// FileSave: the current file, no dialog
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
			Assert.Equal(a, P.Ui(() => Current.CurrentFileInfo.FullName));
			// FileSaveWithDate: the name gets today's date
			Assert.Empty(P.Command("FileSaveWithDate"));
			Assert.True(File.Exists(Path.Combine(dir, "a" + DateTime.Now.ToString("dd.MM.yyyy") + ".riko")));
		}
	}
}
