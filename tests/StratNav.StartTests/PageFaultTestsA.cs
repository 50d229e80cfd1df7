using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Elements.Table;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Pages that opened empty, threw or computed a wrong figure, used as a user would.</summary>
	public partial class StratNavCommandTests
	{
		static IEnumerable<Control> Visible => ProgramHost.All(P.Window).Where(c => c.Visible);

		[Fact]
		public void TablePage_DrawsItsHeadersUnscrolled() => F.Run(GetType(), nameof(TablePage_));
		static void TablePage_()
		{
			NewDocument();
			P.Select("Geschäftsfelder");
			P.Ui(() =>
			{
				Assert.All(Visible.OfType<TableView>(), t => Assert.Equal(Point.Empty, t.AutoScrollPosition));
				foreach (var h in Visible.OfType<TableHeader>()) h.Refresh(); // paints at once: no header item before the first
			});
			P.Select("Risikoinventar"); // the window's message loop still runs
		}

		static T Box<T>(string name) where T : Control => Visible.OfType<T>().First(c => c.Name == name);

		/// <summary>Enters a box as a user does: focus, then the change (the next box's focus validates it, so its binding writes).</summary>
		static void Enter<T>(string name, Action<T> set) where T : Control
		{
			var c = Box<T>(name);
			c.Focus();
			Application.DoEvents();
			set(c);
			Application.DoEvents();
		}

		[Fact]
		public void Gesamtrisiko_SecondVisitShowsItsPage() => F.Run(GetType(), nameof(Gesamtrisiko_));
		static void Gesamtrisiko_()
		{
			NewDocument();
			P.Select("Gesamtrisiko Eingabe");
			P.Select("Gesamtrisiko Kennzahlen");
			P.Select("Gesamtrisiko Eingabe"); // back to a page visited before: its form, not the last one
			P.Ui(() => Box<TextBox>("Umsatz").Text = 1234.5.ToString("N"));
			P.Select("Gesamtrisiko Kennzahlen");
			Assert.Equal(1234.5.ToString("N"), P.Ui(() => Box<Label>("Umsatz").Text));
		}

		[Fact]
		public void ChecklisteInformationsbedarf_StoresTheAnswers() => F.Run(GetType(), nameof(Checkliste_));
		static void Checkliste_()
		{
			NewDocument();
			P.Select("Checkliste Informationsbedarf");
			P.Ui(() => { P.Window.TreeView1.SelectedNode = P.Window.TreeView1.SelectedNode.Nodes[0]; Application.DoEvents(); }); // its first category
			P.Ui(() =>
			{
				var box = Visible.OfType<ComboBox>().First(c => "JA1".Equals(c.Tag));
				Assert.True(box.Enabled);
				box.SelectedIndex = 1; // vorhanden
				Assert.Equal(new[] { "JA1" }, new Evdavik.Documents.SafeWrap<norlebex.CLibua.ChecklisteUnterlagenRating>(Doc, "NORLEBEX.CLIBUA").Content.ids);
			});
		}

		[Fact]
		public void Bonitaet_ShowsAndStoresTheRecord() => F.Run(GetType(), nameof(Bonitaet_));
		static void Bonitaet_()
		{
			NewDocument();
			P.Select("Bonität");
			P.Ui(() =>
			{
				Assert.Equal(norlebex.Bonitaet.FormBonitaet.RatingGrund.Length, Box<ComboBox>("boxGrund").Items.Count);
				Enter<ComboBox>("boxGrund", c => c.SelectedIndex = 1);
				Enter<ComboBox>("boxRating", c => c.SelectedIndex = 2);
				Enter<TextBox>("tbAnalyst", c => c.Text = "Muster");
				Enter<ComboBox>("boxGrund", c => { });
			});
			P.Select("Risikoinventar");
			var data = P.Ui(() => norlebex.Bonitaet.BonitaetExtension.Bonitaet.Wrap(Doc).Content);
			Assert.Equal(new object[] { "Muster", 1, 2 }, new object[] { data.Analyst, data.RatingGrund, data.RatingNote });
		}

		[Fact]
		public void Kreditrahmen_FactorsInPercent() => F.Run(GetType(), nameof(Kreditrahmen_));
		static void Kreditrahmen_()
		{
			NewDocument();
			P.Ui(() =>
			{
				// the plan year: EBIT 300,000, free cash flow 246,000, net income 196,000
				var ja = Doc.PlanJahresabschluesse().letzter();
				foreach (var (name, v) in new[] { ("Umsatz", 1000000.0), ("Material", 400000.0), ("Personal", 200000.0), ("Sonstiges", 50000.0), ("Abschreibungen", 50000.0), ("Zinsaufwand", 20000.0), ("steuersatz", 0.3) })
					ja[name] = v;
				Assert.Equal(new[] { 300000.0, 246000.0, 196000.0 }, new[] { ja["EBIT"], ja["freecashflow"], ja["Jahresueberschuss"] });
			});
			var errors = P.Rec.Errors.Count;
			P.Select("Kreditrahmen-Rechner");
			Assert.Equal(errors, P.Rec.Errors.Count); // the plan year has the positions the page reads
			P.Ui(() =>
			{
				Enter<PercentBox>("EBIT", c => c.Text = "300");
				Enter<PercentBox>("FCF", c => c.Text = "200");
				Enter<PercentBox>("Gewinn", c => c.Text = "100");
				var form = Visible.OfType<teldarel.KRahmen.FormKreditrahmenRechner>().Single();
				Assert.Equal(form.formatstring.Format(300000 * 3 + 246000 * 2 + 196000 * 1, false), Box<Label>("MaxKreditrahmen2").Text);
			});
		}

		/// <summary>A new document with statements and an overdraft line, simulated by the valuation's simulation (200 loops).</summary>
		internal static void ValuedDocument()
		{
			NewDocument();
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
				{
					foreach (var k in new[] { "Material", "Personal", "Eigenkapital", "Liquiditaet" }) ja[k] = 1000;
					ja["Umsatz"] = 5000;
				}
				var kr = norlebex.KreditSpiegel.KSSetup.CreateDispo(); Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kr); kr.OnActivate(); // the valuation with loans needs an overdraft line
			});
			var options = Evdavik.Aggr.SimOptions.CurrentInstance;
			var loops = options.loops;
			options.loops = 200; // the user's simulation options: a short run
			try
			{
				var sf = P.Ui(() => { var f = new Evdavik.Aggr.SimulationForm(P.Window, null, null, new Evdavik.Aggr.DefaultObserver()); f.StartIt(Evdavik.Aggr.SimulationFrame.Frames["UWert"], Doc); return f; }); // the valuation's simulation
				Assert.True(sf.FinishedEvent.WaitOne(120000));
				Assert.Null(sf.Run.Error);
			}
			finally { options.loops = loops; }
		}

		[Fact]
		public void Impairment_ValueInUseFromTheCompanyValue() => F.Run(GetType(), nameof(Impairment_));
		static void Impairment_()
		{
			ValuedDocument();
			P.Select("Impairment-Test");
			P.Ui(() =>
			{
				Enter<PercentBox>("ba", c => c.Text = "10"); // Bewertungsabschlag
				Enter<DoubleBox>("bwa", c => { });
				var uw = new norlebex.UWert.UWDocument(Doc);
				var wert = norlebex.UWert.UWRisikozuschlag.Create(uw, uw.SimResultAlternative(0)).Unternehmenswert();
				Assert.True(wert > 0, wert.ToString());
				var cur = (teldarel.common.currency)_AggrServicesExtension.Currency(Doc);
				Assert.Equal(new[] { cur.format(wert), cur.format(wert * (1 - 0.1)) }, new[] { Box<Label>("uw").Text, Box<Label>("NW").Text }); // Nutzungswert = Unternehmenswert * (1 - Abschlag)
			});
		}
	}
}
