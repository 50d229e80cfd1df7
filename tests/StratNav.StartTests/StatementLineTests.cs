using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Lines of statement pages that showed zero: the cash flow's provisions row, the restructuring plan's costs.</summary>
	[Collection("Program")]
	public class StatementLineTests
	{
		readonly ProgramFixture F;
		public StatementLineTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Pensions 100 to 130 in the second actual year: the row shows the rise of 30 that "Mittelfluss aus dem Result" adds.</summary>
		[Fact]
		public void CashFlow_ProvisionsRowShowsTheRiseTheSumAdds() => F.Run(GetType(), nameof(CashFlow_));
		static void CashFlow_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select("Jahresabschlüsse");
			P.Ui(() => { ProgramHost.All(P.Window).OfType<Button>().Single(b => b.Name == "Neu" && b.Visible).PerformClick(); Application.DoEvents(); });
			P.Ui(() => { Doc.IstJahresabschluesse()[0]["pensionsrueckstellungen"] = 100; Doc.IstJahresabschluesse()[1]["pensionsrueckstellungen"] = 130; });
			P.Ui(() =>
			{
				P.Window.TreeView1.SelectedNode = P.Window.TreeView1.Nodes[0].Nodes.Cast<TreeNode>().First(n => n.Text == "Jahresabschlüsse").Nodes[1].Nodes.Cast<TreeNode>().First(n => n.Text == "Cash-Flow-Rechnung");
				Application.DoEvents();
			});
			var html = Path.Combine(Path.GetTempPath(), "cashflow-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".html");
			P.Answer(ProgramHost.FileDialog(html), ProgramHost.Ok(new List<Form>()));
			Assert.Empty(P.Command("SaveAsHTML"));
			var text = System.Net.WebUtility.HtmlDecode(Regex.Replace(File.ReadAllText(html), "<[^>]*>", " "));
			Assert.Matches("Veränderung Pensions- und langfristige Rückstellungen\\s+30,00 €", text);
			Assert.Matches("Mittelfluss aus dem Result\\s+30,00 €", text);
		}
	}

	[Collection("Program2")]
	public class SaniPlanLineTests
	{
		readonly ProgramFixture2 F;
		public SaniPlanLineTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>"Sanierung Plananpassung" shows the plan's material 2,100,000 and staff 1,600,000; a sure measure of -10 % on material
		/// (the measures' standard, a quota of 0.9) gives the expected 1,890,000.</summary>
		[Fact]
		public void Plananpassung_ShowsThePlanCosts_ItsAdjustmentActsOnThem() => F.Run(GetType(), nameof(Plananpassung_));
		static void Plananpassung_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew");
			P.Ui(() =>
			{
				var plan = NavBase.Program.CurrentDocument.PlanJahresabschluesse()[0];
				plan["Umsatz"] = 5500000; plan["Material"] = 2100000; plan["Personal"] = 1600000;
				var measures = NavBase.Program.CurrentDocument["NORLEBEX.MASSNAHMEN"]; // of the measures' module the configuration loads
				var standard = measures.GetType().GetProperty("Standard").GetValue(measures);
				standard.GetType().GetField("materialkostenquote").SetValue(standard, 0.9);
			});
			P.Select("Sanierung Plananpassung");
			var lines = P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<norlebex.Sanierung.AnpassungLine>().ToList());
			Func<string, norlebex.Sanierung.AnpassungLine> line = label => lines.Single(l => l.LabelControl.Text.StartsWith(label));
			Func<string, string, string> text = (label, box) => P.Ui(() => line(label).Controls[box].Text.Trim()); // the shown value, its expected value
			Assert.Equal(new[] { "2.100.000,00", "1.600.000,00" }, new[] { "Materialaufwand", "Personalaufwand" }.Select(l => text(l, "InputControl")));
			Assert.StartsWith("1.890.000,00", text("Materialaufwand", "Erwartungswert"));
		}
	}
}
