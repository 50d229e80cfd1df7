using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using norlebex.uprofil;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Figures typed into the plan and actual years' pages: a second year of each, the plan's percent change.</summary>
	[Collection("Program")]
	public class PlanYearInputTests
	{
		readonly ProgramFixture F;
		public PlanYearInputTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Selects the page of the year'th statement under the folder (Jahresabschlüsse, Planjahre).</summary>
		static void Select(string folder, int year, string page) => P.Ui(() =>
		{
			var node = P.Window.TreeView1.Nodes[0].Nodes.Cast<TreeNode>().First(n => n.Text == folder).Nodes[year].Nodes.Cast<TreeNode>().First(n => n.Text == page);
			P.Window.TreeView1.SelectedNode = node;
			Application.DoEvents();
			Assert.Same(node, P.Program.CurrentNode);
		});

		/// <summary>A new document with a second year added by "Neuer Jahresabschluss" on the folder's page.</summary>
		static void SecondYear(string folder)
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select(folder);
			var errors = P.Rec.Errors.Count;
			P.Ui(() => { ProgramHost.All(P.Window).OfType<Button>().Single(b => b.Name == "Neu" && b.Visible).PerformClick(); Application.DoEvents(); });
			Assert.Equal(errors, P.Rec.Errors.Count);
			Assert.Equal(2, P.Ui(() => P.Window.TreeView1.Nodes[0].Nodes.Cast<TreeNode>().First(n => n.Text == folder).Nodes.Count));
		}

		/// <summary>Types the figure into the line's box on the page shown and leaves the box.</summary>
		static void Type(string line, double figure) => P.Ui(() =>
		{
			var boxes = ProgramHost.All(P.Window).OfType<PlanInputControl>().Where(c => c.Visible).ToList();
			boxes.Single(c => c.Name == line).InputControl.Focus();
			boxes.Single(c => c.Name == line).InputControl.Text = figure.ToString();
			boxes.First(c => c.Name != line).InputControl.Focus();
			Application.DoEvents();
		});

		[Fact]
		public void TwoPlanYears_EachKeepsItsFigures() => F.Run(GetType(), nameof(TwoPlanYears_));
		static void TwoPlanYears_()
		{
			SecondYear("Planjahre");
			Select("Planjahre", 1, "Plan-Bilanz");
			Type("Eigenkapital", 500);
			Select("Planjahre", 0, "Plan-Bilanz");
			Type("Eigenkapital", 100);
			Select("Planjahre", 1, "Plan-Bilanz");
			P.Select("Risiken"); // leaving the page writes it back
			Assert.Equal(new[] { 100.0, 500.0 }, P.Ui(() => Doc.PlanJahresabschluesse().Select(j => j["Eigenkapital"]).ToArray()));
		}

		/// <summary>The second actual year's cash flow: EBITDA 350 (sales 1000 - material 400 - staff 200 - other 50), financial result
		/// -20 (interest) and pensions up 100 to 130 give 360 from the result; cash up 100 to 160 is the change of funds.</summary>
		[Fact]
		public void SecondActualYear_GetsItsNodeAndCashFlow() => F.Run(GetType(), nameof(SecondActualYear_));
		static void SecondActualYear_()
		{
			SecondYear("Jahresabschlüsse");
			P.Ui(() =>
			{
				foreach (var (ja, pensions, cash) in new[] { (Doc.IstJahresabschluesse()[0], 100.0, 100.0), (Doc.IstJahresabschluesse()[1], 130.0, 160.0) })
					foreach (var (n, v) in new[] { ("Umsatz", 1000.0), ("Material", 400.0), ("Personal", 200.0), ("Sonstiges", 50.0), ("Abschreibungen", 50.0), ("Zinsaufwand", 20.0),
						("pensionsrueckstellungen", pensions), ("Liquiditaet", cash) })
						ja[n] = v;
			});
			Select("Jahresabschlüsse", 1, "Cash-Flow-Rechnung");
			var html = Path.Combine(Path.GetTempPath(), "cashflow-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".html");
			P.Answer(ProgramHost.FileDialog(html), ProgramHost.Ok(new List<Form>()));
			Assert.Empty(P.Command("SaveAsHTML"));
			var text = System.Net.WebUtility.HtmlDecode(Regex.Replace(File.ReadAllText(html), "<[^>]*>", " "));
			Assert.Matches("Mittelfluss aus dem Result\\s+360,00 €", text);
			Assert.Matches("Fondsveränderungen\\s+60,00 €", text);
		}

		/// <summary>The Plan-GuV's tax line: the rate typed beside the tax, 30 %, taxes the pre-tax result 3,900 (sales 5,500 less
		/// material 1,100 and other 500) at 1,170 and leaves the annual surplus 2,730; the document saved and opened keeps the rate.</summary>
		[Fact]
		public void PlanGuv_TheTypedTaxRate_TaxesThePlanYear_KeptAfterSaveAndOpen() => F.Run(GetType(), nameof(TaxRate_));
		static void TaxRate_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select("Plan-GuV");
			Type("Umsatz", 5500); Type("Material", 1100); Type("Sonstiges", 500);
			TypeRate("30");
			Assert.Equal(new[] { 3900.0, 1170.0, 2730.0 }, P.Ui(() => new[] { "ErgebnisVorSteuer", "EuESteuern", "Jahresueberschuss" }.Select(n => Math.Round(Doc.PlanJahresabschluesse()[0][n], 2)).ToArray()));
			var file = Path.Combine(Path.GetTempPath(), "steuer-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".riko");
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileSaveAs"));
			Assert.Empty(P.Command("FileNew"));
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			P.Select("Plan-GuV");
			Assert.Equal("30,0", P.Ui(() => ProgramHost.All(P.Window).OfType<PlanSteuerControl>().Single(c => c.Visible).ExtraControl.Text.Trim()));
			Assert.Equal(2730.0, P.Ui(() => Math.Round(Doc.PlanJahresabschluesse()[0]["Jahresueberschuss"], 2)));
		}

		/// <summary>Types the rate into the box beside the tax on the Plan-GuV shown (in the line's view) and leaves the box.</summary>
		internal static void TypeRate(string rate) => P.Ui(() =>
		{
			var line = ProgramHost.All(P.Window).OfType<PlanSteuerControl>().Single(c => c.Visible && c.Name == "EuESteuern");
			Assert.True(line.ClientRectangle.Contains(line.ExtraControl.Bounds), line.ExtraControl.Bounds + " outside " + line.ClientRectangle);
			line.ExtraControl.Focus();
			line.ExtraControl.Text = rate;
			ProgramHost.All(P.Window).OfType<PlanInputControl>().First(c => c.Visible && c != line).InputControl.Focus();
			Application.DoEvents();
		});

		/// <summary>"Prozente ändern" +10 % on the Plan-GuV scales each input line from the actual year (sales 1000 to 1100, ...) and the sum line follows.</summary>
		[Fact]
		public void ProzenteAendern_ScalesTheInputLines_TheSumFollows() => F.Run(GetType(), nameof(ProzenteAendern_));
		static void ProzenteAendern_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				foreach (var (n, v) in new[] { ("Umsatz", 1000.0), ("Material", 400.0), ("Personal", 200.0), ("Sonstiges", 50.0), ("Abschreibungen", 50.0), ("Zinsaufwand", 20.0) })
					Doc.IstJahresabschluesse()[0][n] = v;
			});
			P.Select("Plan-GuV");
			var errors = P.Rec.Errors.Count;
			P.Ui(() =>
			{
				var reference = ProgramHost.All(P.Window).OfType<PlanReferenceControl>().Single(c => c.Visible);
				reference.VorgabeProzente.Text = "10";
				reference.ApplyProzenteAendern.PerformClick();
				Application.DoEvents();
			});
			Assert.Equal(errors, P.Rec.Errors.Count);
			var plan = P.Ui(() => Doc.PlanJahresabschluesse()[0]);
			Assert.Equal(new[] { 1100.0, 440.0, 22.0, 308.0 }, P.Ui(() => new[] { "Umsatz", "Material", "Zinsaufwand", "ErgebnisVorSteuer" }.Select(n => Math.Round(plan[n], 2)).ToArray()));
		}
	}
}
