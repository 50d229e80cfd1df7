/*
 * Checks that the remaining costs of measures are booked into a plan year, and that a balance
 * sheet is balanced. The booking counts the standard measure plus every active measure whose mixes
 * include the chosen mix, and a mix set in the context takes precedence over the one passed in.
 * Costs land in aoErgebnis when that value is data. When aoErgebnis is a formula, costs land in
 * aoaufwendungen and proceeds in aoertraege. DefaultAusgleich closes a gap on the assets side with
 * bank debt that also covers its own interest, and a surplus of liabilities with cash.
 */
using Evdavik.Aggr;
using Evdavik.Algebra.Variables;
using Evdavik.Properties;
using norlebex.Massnahmen;
using teldarel.data;
using Xunit;
using Massnahme = norlebex.Massnahmen.Massnahme;

namespace StratNav.Tests
{
	/// <summary>Measures (053): the remaining costs of the measures of a mix are booked into the plan year.</summary>
	public class MassnahmenTests
	{
		/// <summary>
		/// Builds a year in which aoErgebnis is either plain data or the formula aoertraege −
		/// aoaufwendungen. The flag decides where the booking has to go.
		/// </summary>
		static PropertyProvider Year(bool aoErgebnisWriteable)
		{
			var t = new PropertyTemplate<PropertyProvider>("Massnahmen");
			t.AddValues(new PropertyValueTemplate[] { new PropertyDataTemplate<double>("aoertraege"), new PropertyDataTemplate<double>("aoaufwendungen"),
				aoErgebnisWriteable ? (PropertyValueTemplate)new PropertyDataTemplate<double>("aoErgebnis") : new PropertyFormulaTemplate<double>("aoErgebnis", "aoertraege-aoaufwendungen") });
			t.Initialize();
			return t.CreateProvider(true);
		}

		/// <summary>
		/// The standard measure (10) counts in every mix. "Werk schließen" (100) counts only in
		/// Mix1, "Verkauf" (−30) in Mix1 and Mix2, and the inactive measure (1000) never counts.
		/// </summary>
		static Massnahmeinventar Inventar() => new Massnahmeinventar
		{
			Standard = new Massnahme { bezeichnung = "Standard", Restkosten = 10 },
			Massnahmen = new[]
			{
				new Massnahme { bezeichnung = "Werk schließen", Restkosten = 100, Mixe = Mix.Mix1 },
				new Massnahme { bezeichnung = "Verkauf", Restkosten = -30, Mixe = Mix.Mix1 | Mix.Mix2 },
				new Massnahme { bezeichnung = "verworfen", Restkosten = 1000, Mixe = Mix.Mix1, active = false },
			}
		};

		[Fact]
		public void RemainingCostsOfTheMixAreBookedIntoTheYear()
		{
			var year = Year(true);
			// Applied through the IPeriodModification interface, with Mix1 given to the
			// constructor.
			IPeriodModification m = new MassnahmenModificationRestkosten(Inventar(), Mix.Mix1);
			m.Apply(year, new ModificationContext());
			// standard 10 + 100 - 30; the inactive measure is left out
			Assert.Equal(-80, year["aoErgebnis"]);

			// the mix in the context overrides the one given: in mix 2 only standard and sale count
			year = Year(true);
			// The context's Mix2 wins over the Mix1 from the constructor: 10 − 30 = −20 in costs,
			// so aoErgebnis becomes 20.
			var ctx = new ModificationContext();
			ctx.Set(ML.Mix, Mix.Mix2);
			m.Apply(year, ctx);
			Assert.Equal(20, year["aoErgebnis"]);
		}

		[Fact]
		public void ComputedResultGetsCostsAsExpensesAndProceedsAsIncome()
		{
			var year = Year(false);
			// With aoErgebnis computed, Mix1's total costs of 80 go to aoaufwendungen and nothing
			// goes to aoertraege.
			new MassnahmenModificationRestkosten(Inventar(), Mix.Mix1).Restkosten(year, new ModificationContext());
			Assert.Equal(80, year["aoaufwendungen"]);
			Assert.Equal(0, year["aoertraege"]);

			var inv = Inventar();
			// A standard of −50 makes Mix2's total −50 − 30 = −80. The proceeds of 80 go to
			// aoertraege, and the formula gives aoErgebnis 80.
			inv.Standard.Restkosten = -50;
			year = Year(false);
			new MassnahmenModificationRestkosten(inv, Mix.Mix2).Restkosten(year, new ModificationContext());
			Assert.Equal(80, year["aoertraege"]);
			Assert.Equal(80, year["aoErgebnis"]);
		}

		[Fact]
		public void DefaultBalancingFinancesTheGapByTheBank()
		{
			// Equity is the previous year's equity less interest, so any interest the balancing
			// adds lowers the liabilities side.
			var t = new PropertyTemplate<PropertyProvider>("Bilanz");
			t.AddValues(new PropertyValueTemplate[] {
				new PropertyDataTemplate<double>("anlagen"), new PropertyDataTemplate<double>("liquideMittel"),
				new PropertyDataTemplate<double>("verbindlichkeitenBanken"), new PropertyDataTemplate<double>("zinsaufwendungen"),
				new PropertyDataTemplate<double>("ekVorjahr"),
				new PropertyFormulaTemplate<double>("eigenkapital", "ekVorjahr-zinsaufwendungen"),
				new PropertyFormulaTemplate<double>("BilanzsummeAktiv", "anlagen+liquideMittel"),
				new PropertyFormulaTemplate<double>("BilanzsummePassiv", "eigenkapital+verbindlichkeitenBanken") });
			t.Initialize();
			var p = t.CreateProvider(true);
			// Assets of 1100 against 500 equity and 500 debt leave a gap of 100.
			p["anlagen"] = 1100; p["ekVorjahr"] = 500; p["verbindlichkeitenBanken"] = 500;

			JAAusgleich a = new DefaultAusgleich { fkzins = 0.1 };
			a.Ausgleich(p);
			Assert.Equal(p["BilanzsummeAktiv"], p["BilanzsummePassiv"], 4);
			// the new debt also pays the interest it causes: 100 / (1 - 0.1)
			Assert.Equal(500 + 100 / 0.9, p["verbindlichkeitenBanken"], 4);
			// The interest of 0.1 × 111.11 = 11.11 lowers equity by that amount, so the
			// liabilities side grows by 111.11 − 11.11 = 100, exactly the gap.
			Assert.Equal(0.1 * 100 / 0.9, p["zinsaufwendungen"], 4);

			// more liabilities than assets: the surplus is cash
			p["liquideMittel"] = 0;
			var before = p["BilanzsummePassiv"];
			// With no cash, assets are set 300 below the liabilities side. Balancing must add 300
			// in cash rather than reduce debt.
			p["anlagen"] = before - 300;
			a.Ausgleich(p);
			Assert.Equal(300, p["liquideMittel"], 4);
		}
	}
}
