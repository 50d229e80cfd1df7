using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using norlebex.KreditSpiegel;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The pages the tree opens: insurances, currency hedges, plan uncertainties.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The user leaves a field: its bindings take its text (Validating, as a focus change raises it).</summary>
		internal static void Leave(Control c) => typeof(Control).GetMethod("OnValidating", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(c, new object[] { new CancelEventArgs() });

		static Control Field(string name) => ProgramHost.All(P.Program.CurrentNode.control()).First(c => c.Name == name);

		static string[] GridNames() => P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single().Rows.Cast<DataGridViewRow>().Select(r => ((string)r.Cells[0].Value).Trim()).ToArray());

		/// <summary>"Versicherungen" (Risikoanalyse): the category's button opens its page, "Neu" there adds a policy (dated from today), whose
		/// insurer and cover typed in are kept after save and open, listed by the report "Versicherungen" and offered in "Bündelmanager (Versicherungen)".</summary>
		[Fact]
		public void Versicherungen_AnInsuranceAddedAndEdited_IsKeptAndListed() => F.Run(typeof(StratNavCommandTests), nameof(Insurance_));
		static void Insurance_()
		{
			NewDocument();
			var errors = P.Rec.Errors.Count;
			P.Select(@"Risikoanalyse\Versicherungen");
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Evdavik.BaseCtrl.FlatButton>().Single(b => b.Text == "Sachversicherung").PerformClick());
			Assert.Equal("Sachversicherung", P.Ui(() => P.Program.CurrentNode.Text));
			P.Ui(() =>
			{
				ProgramHost.All(P.Program.CurrentNode.control()).OfType<Evdavik.BaseCtrl.FlatButton<object>>().Single().PerformClick();
				foreach (var (name, text) in new[] { ("Police", "Feuer"), ("gesellschaft", "Allianz"), ("Deckungssumme", "50000") })
				{
					Field(name).Text = text;
					Leave(Field(name));
				}
			});
			Assert.Empty(P.Rec.Errors.Skip(errors));
			var file = HoldingCommandTests.SaveAs();
			NewDocument();
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			var v = P.Ui(() => Doc.Get(norlebex.Risiken.RI.Versicherungen).items.Single());
			Assert.Equal((1, "Feuer", "Allianz", 50000.0, DateTime.Today), (v.kategorie, v.police, v.gesellschaft, v.DeckungssummeSng, v.beginn));
			var report = PageText(@"Berichte\Versicherungen");
			Assert.Contains("Allianz", report);
			Assert.Contains("50.000", report);
			P.Select("Bündelmanager (Versicherungen)");
			Assert.Contains("Feuer", GridNames());
		}

		/// <summary>"Währungsabsicherungen" (Finanzen und Rating): "Neue Absicherung" adds a hedge, its link in the list opens its page; the
		/// name, nominal and rate typed there are kept after save and open, and "Bündelmanager (Unternehmenswert)" offers it.</summary>
		[Fact]
		public void Waehrungsabsicherungen_AHedgeAdded_IsKeptAndOfferedInTheBundles() => F.Run(typeof(StratNavCommandTests), nameof(Hedge_));
		static void Hedge_()
		{
			NewDocument();
			var errors = P.Rec.Errors.Count;
			P.Select(@"Finanzen und Rating\Währungsabsicherungen");
			var list = P.Program.CurrentNode;
			P.Ui(() => ProgramHost.All(list.control()).OfType<Button>().Single(b => b.Text == "Neue Absicherung").PerformClick());
			Assert.Equal(1, P.Ui(() => list.Nodes.Count));
			TypeHedge("USD-Future", 0, "1,2"); // Future-Short
			P.Select(@"Finanzen und Rating\Kreditspiegel");
			Assert.Equal("USD-Future", P.Ui(() => list.Nodes[0].Text));
			var file = HoldingCommandTests.SaveAs();
			NewDocument();
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			var wa = P.Ui(() => Doc.Get(KS.Waehrungsabsicherungen).absicherungen.Single());
			Assert.Equal(("USD-Future", 1000.0, 1.2, 0), (wa.bezeichnung, wa.nominal, wa.kurs, wa.type));
			P.Select("Bündelmanager (Unternehmenswert)");
			Assert.Contains("USD-Future", GridNames());
			Assert.Empty(P.Rec.Errors.Skip(errors));
		}

		/// <summary>Opens the first hedge's page by its link in the list (RenderWA) and types a hedge of 1000 USD at the rate (EUR per USD) and price
		/// over the first plan year.</summary>
		internal static void TypeHedge(string name, int type, string kurs, string preis = "")
		{
			P.Ui(() => Doc.Get(KS.Waehrungsabsicherungen).absicherungen[0].OnActivate());
			Assert.IsType<FormWaehrungsabsicherung>(P.Ui(() => P.Program.CurrentNode.control()));
			P.Ui(() =>
			{
				var plan = Doc.PlanJahresabschluesse()[0];
				Field("Bezeichnung").Text = name;
				Field("Nominal").Text = "1000";
				Field("KursBox").Text = kurs;
				Field("PreisBox").Text = preis;
				((ComboBox)Field("TypBox")).SelectedValue = type;
				((DateTimePicker)Field("AnfangBox")).Value = ((DateTimePicker)Field("EffektivBox")).Value = plan.startdate;
				((DateTimePicker)Field("EndeBox")).Value = plan.startdate.AddMonths(6);
			});
		}

		/// <summary>"Planungsunsicherheiten" (beside "Planjahre"): a normal uncertainty of 10 % typed for "Umsatzerlöse" is kept when the page
		/// is left and draws the sales in a run, so the pre-tax result (sales 5500 less costs) spreads by 10 % of 5500; without it, not at all.</summary>
		[Fact]
		public void Planungsunsicherheiten_AnUncertaintyTypedWidensTheSpreadInARun() => F.Run(typeof(StratNavCommandTests), nameof(Uncertainty_));
		static void Uncertainty_()
		{
			DocumentWithTwoRisks(true);
			P.Ui(() => { foreach (var r in Doc.Risikoinventar().Risiken) r.ResetSchaeden(); });
			double Spread() => SimulateCommand(2000).Ergebnisse.Result["ErgebnisVorSteuer", 0, 0].mabw;
			Assert.Equal(0, Spread(), 6);
			P.Select("Planungsunsicherheiten");
			var errors = P.Rec.Errors.Count;
			P.Ui(() =>
			{
				var page = P.Program.CurrentNode.control();
				var label = ProgramHost.All(page).Single(c => c is Label && c.Text == "Umsatzerlöse");
				var sales = (TableLayoutPanel)label.Parent;
				var box = sales.Controls.Cast<Control>().OfType<Evdavik.BaseCtrl.DoubleBox>().First(c => sales.GetRow(c) == sales.GetRow(label));
				box.Text = "10";
				typeof(Control).GetMethod("OnValidated", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(box, new object[] { EventArgs.Empty });
			});
			P.Select("Planjahre");
			Assert.Empty(P.Rec.Errors.Skip(errors));
			Assert.Equal(0.1, P.Ui(() => Doc.PlanParameter().Planungsunsicherheiten.Single(u => u.name == "Umsatz").Normal ?? 0), 6);
			Assert.InRange(Spread(), 550 * 0.9, 550 * 1.1);
		}
	}
}

namespace StratNav.Tests
{
	/// <summary>A currency hedge in the ninth configuration's run (026 RFFrame, whose statements book its result).</summary>
	[Collection("Program9")]
	public class HedgeRunTests
	{
		readonly ProgramFixture9 F;
		public HedgeRunTests(ProgramFixture9 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>A hedge added on "Währungsabsicherungen", typed as a put bought (1000 USD at 0,1 EUR, price 250, in the first plan year) and put into
		/// "Mix 1": the run's alternative of that bundle books its result, the price paid for a put out of the money, as extraordinary expense; the reference none;
		/// typed as a call in the money in "Mix 2", that bundle's alternative gains.</summary>
		[Fact]
		public void Waehrungsabsicherungen_AHedgeInABundle_ChangesItsAlternativesResult() => F.Run(typeof(HedgeRunTests), nameof(Run_));
		static void Run_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() }) { ja["Umsatz"] = 5000; ja["Material"] = ja["Eigenkapital"] = ja["Liquiditaet"] = 1000; }
				Doc.Get(KS.Kredite).AddKredit(KSSetup.CreateDispo()); // the overdraft the run's normalizer needs
				var usd = Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario["USD"]; // 1,25 USD per EUR
				usd.Chain.Validate(usd.Parameter); usd.Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] = 1.25;
				Central.Instance.Settings().Get(Evdavik.Sim.QuantilManager.DefaultSettingsName).AddDefinition(new Evdavik.Sim.QuantilDefinition("aoaufwendungen", true, false, false, false, false, false));
			});
			P.Select("Währungsabsicherungen");
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Button>().Single(b => b.Text == "Neue Absicherung").PerformClick());
			StratNavCommandTests.TypeHedge("USD-Put", 3, "0,1", "250"); // Put-Long
			P.Select("Kreditspiegel");
			P.Ui(() => Doc.Get(KS.Waehrungsabsicherungen).absicherungen[0].Mixe = Mix.Mix1); // as "Bündelmanager (Finanzierung)" sets it
			var run = StratNavCommandTests.SimulateCommand(100);
			Assert.Null(run.Error);
			var r = run.Ergebnisse.Result;
			// the put is out of the money (the rate 1,25 USD per EUR is 0,8 EUR per USD, above 0,1), so the bundle's alternative pays its price,
			// which lowers its pre-tax result
			Assert.Equal(0, r["aoaufwendungen", 0, 0].mw);
			Assert.Equal(250, r["aoaufwendungen", 0, 1].mw, 6);
			Assert.Equal(r["ErgebnisVorSteuer", 0, 0].mw - 250, r["ErgebnisVorSteuer", 0, 1].mw, 6);
			// the same hedge typed as a call bought (at 0,5, price 100) in "Mix 2", the run's alternative beside the reference: it gains
			// 1,000 · (0,8 - 0,5) - 100 = 200
			StratNavCommandTests.TypeHedge("USD-Call", 1, "0,5", "100"); // Call-Long
			P.Select("Kreditspiegel");
			P.Ui(() => Doc.Get(KS.Waehrungsabsicherungen).absicherungen[0].Mixe = Mix.Mix2);
			r = StratNavCommandTests.SimulateCommand(100).Ergebnisse.Result;
			Assert.Equal(r["ErgebnisVorSteuer", 0, 0].mw + 200, r["ErgebnisVorSteuer", 0, 1].mw, 6);
		}
	}
}
