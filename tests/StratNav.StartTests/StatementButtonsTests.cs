using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using norlebex.KreditSpiegel;
using norlebex.uprofil;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The buttons of the Plan-GuV's reference box (first configuration).</summary>
	[Collection("Program")]
	public class PlanReferenceBoxTests
	{
		readonly ProgramFixture F;
		public PlanReferenceBoxTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>"Prozente ändern" and both "Umsatz festlegen" (the designer's x = 580 in the box) lie within the box and the reference control.</summary>
		[Fact]
		public void PlanGuv_ReferenceBox_ShowsItsButtons() => F.Run(GetType(), nameof(Buttons_));
		static void Buttons_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select("Plan-GuV");
			P.Ui(() =>
			{
				var reference = ProgramHost.All(P.Window).OfType<PlanReferenceControl>().Single(c => c.Visible);
				foreach (var b in new[] { reference.ApplyProzenteAendern, reference.ApplyUmsatzFestlegen, reference.ApplyUmsatzErhoehung })
					for (var p = b.Parent; p != reference.Parent; p = p.Parent)
						Assert.True(p.RectangleToScreen(p.ClientRectangle).Contains(b.RectangleToScreen(b.ClientRectangle)), b.Name + " outside " + p.Name);
			});
		}

		/// <summary>A plan whose reference year matches no statement falls back to its previous year, labelled by date ("{0:d}"):
		/// the plan keeps that year's jahrgang, the list selects it.</summary>
		[Fact]
		public void PlanGuv_UnknownReferenceYear_SelectsThePreviousYear() => F.Run(GetType(), nameof(UnknownYear_));
		static void UnknownYear_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			var plan = P.Ui(() => (teldarel.data.Planjahr)NavBase.Program.CurrentDocument.PlanJahresabschluesse()[0]);
			P.Ui(() => { plan.refjahr = "1999"; plan.Vorjahr.bezeichnungformat = "{0:d}"; });
			P.Select("Plan-GuV");
			P.Ui(() =>
			{
				var reference = ProgramHost.All(P.Window).OfType<PlanReferenceControl>().Single(c => c.Visible);
				Assert.Equal(plan.Vorjahr.jahrgang, plan.refjahr);
				Assert.Same(plan.Vorjahr, ((PlanReferenceControl.ComboBoxItem)reference.ListeJahresabschluesse.SelectedItem)?.j);
			});
		}
	}

	/// <summary>"Umsatz festlegen" on the Plan-GuV: actual revenue 1000, material 400; a plan revenue of 2000 keeps the material quote (800).</summary>
	[Collection("Program")]
	public class UmsatzFestlegenTests
	{
		readonly ProgramFixture F;
		public UmsatzFestlegenTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void PlanGuv_UmsatzFestlegen_KeepsTheQuotes() => F.Run(GetType(), nameof(Festlegen_));
		static void Festlegen_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() => { var ist = NavBase.Program.CurrentDocument.IstJahresabschluesse().letzter(); ist["Umsatz"] = 1000; ist["Material"] = 400; });
			P.Select("Plan-GuV");
			P.Rec.Reply = ConsoleResult.OK; // overwrite the plan
			P.Ui(() =>
			{
				var reference = ProgramHost.All(P.Window).OfType<PlanReferenceControl>().Single(c => c.Visible);
				reference.NeuerUmsatz.Text = "2000";
				reference.ApplyUmsatzFestlegen.PerformClick();
			});
			Assert.Equal(800, P.Ui(() => NavBase.Program.CurrentDocument.PlanJahresabschluesse().letzter()["Material"]), 6);
		}
	}

	/// <summary>The Kreditspiegel's "Aus Istdaten berechnen" (second configuration).</summary>
	[Collection("Program2")]
	public class KreditspiegelFromActualTests
	{
		readonly ProgramFixture2 F;
		public KreditspiegelFromActualTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>Interest 40 on the actual year's GuV page, bank liabilities 800 and long-term 500 on its Bilanz page, then "Aus Istdaten berechnen", "Ja":
		/// an overdraft of 800 and a repayment loan of 500, both at 40 / 800 = 5 %.</summary>
		[Fact]
		public void AusIstdatenBerechnen_MakesOverdraftAndLoan() => F.Run(GetType(), nameof(FromActual_));
		static void FromActual_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew"); // the WPF result nodes are missing under Mono
			foreach (var (page, line, figure) in new[] { ("GuV", "Zinsaufwand", 40), ("Bilanz", "verbindlichkeitenBanken", 800), ("Bilanz", "langfristigeBankverbindlichkeiten", 500) })
			{
				P.Select(page);
				P.Ui(() => ProgramHost.All(P.Window).OfType<IstInputControl>().Single(c => c.Visible && c.Name == line).InputControl.Text = figure.ToString());
			}
			P.Select("Kreditspiegel"); // leaving the page writes it back
			var errors = P.Rec.Errors.Count;
			P.Answer(f => { f.DialogResult = DialogResult.Yes; return true; });
			P.Ui(() => { ((IButtonControl)ProgramHost.All(P.Window).Single(c => c.Visible && c.Name == "ButtonCompute")).PerformClick(); Application.DoEvents(); });
			Assert.Equal(errors, P.Rec.Errors.Count);
			var k = P.Ui(() => NavBase.Program.CurrentDocument.Get(KS.Kredite).kredite);
			Assert.Equal(new[] { 800.0, 500.0 }, k.Select(c => c.nominal));
			Assert.Equal(new[] { 0.05, 0.05 }, new[] { k[0].Phasen[0], k[1].Phasen[1] }.Select(ph => ph.Zinssatz.Festzins)); // the overdraft's phase, the repayment phase
		}
	}
}
