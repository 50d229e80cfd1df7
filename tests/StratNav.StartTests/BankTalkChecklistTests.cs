/*
 * Marks the Jahresabschluss items tagged JA1 and JA2 as present, saves the document to a new file
 * and opens that file again after a new document has replaced the first, so the report page
 * "Fehlende Unterlagen" shows the answers as read back from the file rather than those still in
 * memory.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The bank-talk checklist (document member TELDAREL.CUR, report REPCUR).</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void Bankgespraech_ASavedDocumentOpensAgainAndREPCURListsWhatIsMissing() => F.Run(GetType(), nameof(Bankgespraech_));
		static void Bankgespraech_()
		{
			NewDocument();
			P.Select("Checkliste Bankgespräch");
			P.Ui(() => { P.Window.TreeView1.SelectedNode = P.Window.TreeView1.SelectedNode.Nodes[0]; Application.DoEvents(); }); // Jahresabschluss
			P.Ui(() => { foreach (var box in Visible.OfType<ComboBox>().Where(c => "JA1".Equals(c.Tag) || "JA2".Equals(c.Tag))) box.SelectedIndex = 1; }); // vorhanden
			var file = Path.Combine(NewDir(), "bankgespraech.riko");
			P.Ui(() => NavBase.Program.CurrentDocumentInformation.CurrentFileInfo = new FileInfo(file));
			Assert.Empty(P.Command("FileSave"));
			NewDocument();
			// The file dialog that FileOpen shows is answered with the saved file before the
			// command runs.
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			var text = PageText("Fehlende Unterlagen");
			Assert.DoesNotContain("Auswertung (BWA)", text);
			Assert.Contains("Summen- und Saldenliste", text);
			Assert.Contains("Investitionsplanung", text);
		}
	}
}
