/*
 * Drives a risk's pages in the running program as a user would: it selects tree nodes, types into
 * named controls and calls non-public WinForms members by reflection, then checks the risk object,
 * the saved file, the Word report or the recorded messages. Each public Fact hands a static body
 * to F.Run, and each body starts with NewDocumentWithRisks or NewDocument. The bodies touch
 * controls only inside P.Ui. RiskPage selects a page and lets it settle, Find searches a control
 * tree by type and optional name, and Until polls a condition.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>A risk's pages (037 RisikoGeneralNeu, RisikoBewertung), its Word report, saving with the page on screen and the online error report.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>Selects the first (n = 0) or second risk's node (page -1) or one of its pages, as a click does; returns the risk.</summary>
		static Risiko RiskPage(int page, int n = 0)
		{
			// The risk is read from the risk node itself, not from the selected child, so page
			// only decides what is shown; for example RiskPage(1, 1) selects the second risk
			// node's second child and returns the second risk.
			var risk = P.Ui(() =>
			{
				// ElementAt throws when the tree holds fewer than n + 1 risk nodes.
				var node = TreeNodes(P.Window.TreeView1.Nodes).OfType<norlebex.Risiken.RisikoNode>().ElementAt(n);
				P.Window.TreeView1.SelectedNode = page < 0 ? node : node.Nodes[page];
				return ((norlebex.Risiken.IRisikoChild)node).Risiko;
			});
			// The pause and the single DoEvents give work queued by the selection time to run
			// before the caller reads the page's controls.
			Thread.Sleep(500);
			P.Ui(() => Application.DoEvents());
			return risk;
		}

		/// <summary>
		/// First throws when nothing matches; with name null the first control of type T in
		/// ProgramHost.All's order is taken.
		/// </summary>
		static T Find<T>(Control c, string name = null) where T : Control => ProgramHost.All(c).OfType<T>().First(x => name == null || x.Name == name);

		/// <summary>Asks on the UI thread until the condition holds (5 s at most).</summary>
		static void Until(Func<bool> f) { for (int i = 0; i < 50 && !P.Ui(f); i++) Thread.Sleep(100); }

		/// <summary>
		/// Used with GetMethod and GetField below to reach non-public instance members.
		/// </summary>
		const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Instance;

		[Fact]
		public void RiskIdentification_ShowsAndKeepsTheRisksTexts() => F.Run(typeof(StratNavCommandTests), nameof(RiskTexts_));
		static void RiskTexts_()
		{
			NewDocumentWithRisks();
			RiskPage(1); // another page of the risk first
			var risk = RiskPage(-1);
			P.Ui(() =>
			{
				var box = Find<TextBox>(norlebex.Risiken.RisikoNode.Form, "txtAllgemeineBeschreibung");
				Assert.Equal(risk.Risikobeschreibung, box.Text); // the catalogue's question, not the title
				box.Text = "Lieferant fällt aus";
				Find<TextBox>(norlebex.Risiken.RisikoNode.Form, "TBOwner").Text = "Einkauf";
			});
			RiskPage(1); // leaving the page
			// Both values are read only after the switch, so this checks that the texts reach the
			// risk once the page is left.
			Assert.Equal(new[] { "Lieferant fällt aus", "Einkauf" }, P.Ui(() => new[] { risk.Risikobeschreibung, risk.owner }));
		}

		[Fact]
		public void FileSave_WritesTheRiskPageOnScreen() => F.Run(typeof(StratNavCommandTests), nameof(SaveShownPage_));
		static void SaveShownPage_()
		{
			NewDocumentWithRisks();
			// Page -1 shows the risk node's own page, which holds boxBezeichnung.
			var risk = RiskPage(-1);
			var file = Path.Combine(NewDir(), "r.riko");
			P.Ui(() => { Find<TextBox>(norlebex.Risiken.RisikoNode.Form, "boxBezeichnung").Text = "Brand im Lager"; Current.CurrentFileInfo = new FileInfo(file); });
			// The save runs while the page is still on screen, so the typed title must reach both
			// risk.titel and the file.
			Assert.Empty(P.Command("FileSave"));
			Assert.Equal("Brand im Lager", P.Ui(() => risk.titel));
			Assert.Contains("Brand im Lager", File.ReadAllText(file));
		}

		[Fact]
		public void RiskIdentification_AddedAttachmentGoesToTheRisk() => F.Run(typeof(StratNavCommandTests), nameof(Attachment_));
		static void Attachment_()
		{
			NewDocumentWithRisks();
			var risk = RiskPage(-1);
			var file = Path.Combine(NewDir(), "gutachten.txt");
			// The file must exist, and the dialog answer must be queued before the click opens the
			// dialog.
			File.WriteAllText(file, "x");
			P.Answer(ProgramHost.FileDialog(file));
			P.Ui(() => Find<Button>(Find<Evdavik.Attachments.AttachmentControl>(norlebex.Risiken.RisikoNode.Form)).PerformClick()); // "+"
			Assert.Equal(new[] { file }, P.Ui(() => risk.attId.ToArray()));
		}

		[Fact]
		public void RiskAssessment_TriangleEnteredOnTheDropDownReachesTheRisk() => F.Run(typeof(StratNavCommandTests), nameof(Triangle_));
		static void Triangle_()
		{
			NewDocumentWithRisks();
			var risk = RiskPage(1);
			var page = norlebex.Risiken.RisikoBewertungNode.Form;
			// the first scenario's distribution control: its button drops the distribution editor down (a loop until it closes)
			var damage = P.Ui(() => { risk.schaeden[0].haeufigkeit = 0.25; return Find<Evdavik.Distribution.CabinetTextControl>(page); });
			// The call is posted rather than run through P.Ui because it does not return until the
			// drop-down closes; run synchronously, it would block the steps that close it.
			P.Window.BeginInvoke((MethodInvoker)(() => typeof(Evdavik.Distribution.CabinetTextControl).GetMethod("ShowDropDown", Hidden).Invoke(damage, null)));
			Form holder = null;
			// holder stays null if no DropDownForm opens within the polling time.
			Until(() => (holder = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "DropDownForm")) != null);
			P.Ui(() =>
			{
				var pick = Find<ComboBox>(holder);
				Assert.Equal("Fester Wert", pick.Text); // the scenario's fixed amount is picked
				pick.SelectedValue = "dreieck";
				// Setting SelectedValue in code does not raise SelectionChangeCommitted, so the
				// protected raiser is called directly.
				typeof(ComboBox).GetMethod("OnSelectionChangeCommitted", Hidden).Invoke(pick, new object[] { EventArgs.Empty }); // as the user's pick
				var editor = Find<Evdavik.Distribution.EditorDreieck>(holder);
				var boxes = ProgramHost.All(editor).OfType<Evdavik.BaseCtrl.DoubleBox>().ToList();
				// The first three DoubleBoxes are taken as Min, Mod and Max in that order.
				for (int i = 0; i < 3; i++) boxes[i].Text = new[] { "100", "200", "600" }[i];
				editor.ValidateChildren(ValidationConstraints.None); // Min, Mod, Max in turn (100 > 0 > 0 at first: no triangle yet)
				// Hiding the holder is what ends the drop-down's loop; the test then waits for the
				// form to be disposed.
				holder.Hide();
			});
			Until(() => holder.IsDisposed);
			Assert.True(P.Ui(() => holder.IsDisposed)); // the drop-down's loop ended
			var d = P.Ui(() => risk.schaeden[0].Damage.PickedIllustration) as Evdavik.Distribution.IllustrateDreieck;
			Assert.Equal(new[] { 100.0, 200, 600 }, new[] { d.Min, d.Mod, d.Max });
			Assert.Equal("Dreiecksverteilung, Minimum=100,00 €, Wahrscheinlichster Wert=200,00 €, Maximum=600,00 €", P.Ui(() => page.Grid[2, 0].FormattedValue));
			// 0.25 * the mean of the 1 %, 3 %, ..., 99 % quantiles (about (100 + 200 + 600) / 3); the 95 % quantile 600 - sqrt(0.05 * 500 * 400)
			Assert.StartsWith("Erwartungswert 74,99 €, Höchstschaden 500,00 €", P.Ui(() => Find<Label>(page).Text));
		}

		[Fact]
		public void RiskAssessment_RefusesATextAsProbability() => F.Run(typeof(StratNavCommandTests), nameof(TextAsProbability_));
		static void TextAsProbability_()
		{
			NewDocumentWithRisks();
			RiskPage(1);
			var grid = norlebex.Risiken.RisikoBewertungNode.Form.Grid;
			// The count is taken first so that only messages produced by this edit are searched.
			int lines = P.Ui(() => P.Rec.Lines.Count);
			P.Ui(() => { grid.CurrentCell = grid[1, 0]; grid.BeginEdit(true); grid.EditingControl.Text = "abc"; grid.EndEdit(); });
			Assert.False(P.Ui(() => grid.IsCurrentCellInEditMode));
			Assert.Contains("Die Eingabe in „Wahrscheinlichkeit p.a.“ ist ungültig; der bisherige Wert bleibt.", P.Ui(() => P.Rec.Lines.Skip(lines).ToList()));
			RiskPage(1, 1); // the next risk's assessment shows its scenarios
			// grid was captured on the first risk's page, so this also requires the same grid
			// object to show the next risk's scenarios.
			Assert.Equal(new[] { 3, 4 }, P.Ui(() => new[] { grid.Columns.Count, grid.Rows.Count }));
		}

		[Fact]
		public void RisikoberichtWord_GivesTheLossAsMoney() => F.Run(typeof(StratNavCommandTests), nameof(ReportLoss_));
		static void ReportLoss_()
		{
			NewDocument();
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Ui(() =>
			{
				var s = Doc.Risikoinventar().Risiken[0].schaeden;
				// Scenarios 0 and 1 of the first generated risk each get p = 0.1: one a fixed
				// 1000, the other a triangle 100/200/600. The report must show both as euro
				// amounts.
				s[0].haeufigkeit = s[1].haeufigkeit = 0.1;
				s[0].Damage.FixedValue = 1000;
				s[1].Damage.Picked = "dreieck";
				var t = (Evdavik.Distribution.IllustrateDreieck)s[1].Damage.PickedIllustration;
				t.Min = 100; t.Mod = 200; t.Max = 600;
			});
			var report = NewFile("verlust.docx");
			// Two answers are queued in order: first the template to use, then the target path of
			// the report.
			P.Answer(ProgramHost.FileDialog(Path.Combine(P.Dir, "Templates", "Risikobericht.docx")), ProgramHost.FileDialog(report));
			OnlyOpenerMissing(P.Command("RisikoberichtWord"));
			using (var word = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(report, false))
			{
				// InnerText joins the body's text, so the formatted amounts are matched as plain
				// text across runs.
				var text = word.MainDocumentPart.Document.Body.InnerText;
				Assert.Contains("Fester Wert 1.000,00 €", text);
				Assert.Contains("Dreiecksverteilung, Minimum=100,00 €, Wahrscheinlichster Wert=200,00 €, Maximum=600,00 €", text);
			}
		}

		[Fact]
		public void OnlineErrorReport_ShowsAndSendsTheError() => F.Run(typeof(StratNavCommandTests), nameof(OnlineErrorReport_));
		static void OnlineErrorReport_()
		{
			NewDocument(); // the report carries the document
			// The local server receives the report, and the using block disposes it at the end.
			using (var server = new UpdateServer.Server("http://localhost:8766/", "9.0.0.0", ""))
			{
				server.Start();
				P.Ui(() => RemoteError.EnableRemoteErrorReporting = true);
				try
				{
					// The answer presses Send when the typed error form appears.
					P.Answer(f => f is Evdavik.Diagnostic.TypedErrorForm && ProgramHost.Press(f, "Send"));
					P.Command("FireError");
				}
				finally { P.Ui(() => RemoteError.EnableRemoteErrorReporting = false); }
				// TryDequeue returns false if no report had arrived by then.
				Assert.True(server.Reports.TryDequeue(out var report));
				Assert.Contains("NullReferenceException", report);
			}
		}
	}
}
