using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using norlebex.Wind;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The wind park's simulation (frame WindFrame) of the sixth configuration, started with the command "Simulate".</summary>
	[Collection("Program6")]
	public class WindSimulationTests
	{
		readonly ProgramFixture6 F;
		public WindSimulationTests(ProgramFixture6 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>
		/// A park of three plan years with one scenario (all of the investment of 380,000 in its first quarter, entered on its page)
		/// and one cluster of two 1-MW turbines running from the park's start, wind 2000 full-load hours and an electricity price of
		/// 50 (both fixed, entered on "Risikofaktoren-Definition"), two cost rows of the cluster entered on its page: maintenance 10,000 a turbine paid yearly in advance, operation 5 a MWh.
		/// Each year pays 2 MW * 2000 h * 50 = 200,000 less 2 * 10,000 and 5 * 2 * 2000, i.e. 160,000. At the rates of
		/// "Interner Zins" (discount 10 %, credit 2.5 %, debit 7 %) the present value is
		/// 160,000 * (1/1.1 + 1/1.1² + 1/1.1³) - 380,000 = 17,896.32, the internal rate r solves
		/// 160,000 * (1/(1+r) + 1/(1+r)² + 1/(1+r)³) = 380,000: r = 12.656 %, and the Baldwin rate is
		/// (160,000 * (1.025² + 1.025 + 1) / 380,000)^(1/3) - 1 = 8.999 %. The report under "Windpark" shows them.
		/// </summary>
		[Fact]
		public void Simulate_TheParksInternalRateAndPresentValue() => F.Run(typeof(WindSimulationTests), nameof(Simulate_));
		static void Simulate_()
		{
			TreeWalkTests.DocumentWithData();
			P.Ui(() =>
			{
				var zins = Doc.Get(norlebex.IZ.IZExtension.Data);
				(zins.Diskontzins, zins.Habenzins, zins.Sollzins) = (0.10, 0.025, 0.07);
				var park = (Windpark)Doc["NORLEBEX.Wind"];
				(park.StartPoint, park.MaxYears, park.PowerOfDevices, park.Investitionssumme) = (new DateTime(2030, 1, 1), 3, 1, 380000);
				park.kostenstruktur.positionen.Clear();
				park.kostenstruktur.Add(new KostenDef { id = "wartung", label = "Wartung", RF = "", scope = Scope.cluster, Payment = PaymentMethod.yearlybefore });
				park.kostenstruktur.Add(new KostenDef { id = "betrieb", label = "Betrieb", RF = "", scope = Scope.cluster, Payment = PaymentMethod.permanent });
				var cl = park.Szenarien[0].cluster[0];
				(cl.Inbetriebnahme, cl.Betriebsdauer, cl.NumberOfDevices) = (park.StartPoint, 20, 2);
			});
			// the factors' start values (t = -1) on "Risikofaktoren-Definition": a random walk without noise keeps them every year
			P.Select("Risikofaktoren-Definition");
			foreach (var (id, value) in new[] { ("Wind", "2000"), ("Strompreis", "50") })
				P.Ui(() =>
				{
					var g = Grids()[0];
					g.CurrentCell = g[0, Enumerable.Range(0, g.RowCount).Single(i => (string)g[0, i].Value == id)];
					Type(Grids()[1][0, 0], value);
				});
			// the whole investment in the first quarter, on the scenario's page
			P.Select("Szenario 1");
			P.Ui(() => Type(Grids().Single(g => g.Columns.Contains("share"))["share", 0], "1"));
			// the cluster's costs entered on its page, valid in its operating years 1 to 3
			P.Select("Cluster 1");
			P.Ui(() =>
			{
				var grid = Grids().Single(g => g.Columns.Contains("fix")); // the cost grid, beside the efficiencies
				foreach (var (row, col, value) in new[] { (0, "fixmin", 10000.0), (0, "fix", 10000.0), (0, "fixmax", 10000.0), (1, "varmin", 5.0), (1, "variable", 5.0), (1, "varmax", 5.0) })
					grid.Rows[row].Cells[col].Value = value;
				grid.Rows[0].Cells["validto"].Value = grid.Rows[1].Cells["validto"].Value = 3;
			});
			var run = StratNavCommandTests.SimulateCommand();
			Assert.Null(run.Error);
			Assert.Equal(0.126563, run.Ergebnisse.Result["InternerZins", 0, 0].mw, 6);
			Assert.Equal(17896.32, run.Ergebnisse.Result["Barwert", 0, 0].mw, 2);
			Assert.Equal(0.089992, run.Ergebnisse.Result["BaldwinZins", 0, 0].mw, 6);
			var report = StratNavCommandTests.PageText("Zinsergebnis");
			Assert.Contains("Interner Zins 12,7%", System.Text.RegularExpressions.Regex.Replace(report, @"\s+", " "));
			Assert.Contains("Barwert 17.896", System.Text.RegularExpressions.Regex.Replace(report, @"\s+", " "));
		}

		static System.Collections.Generic.List<DataGridView> Grids() => ProgramHost.All(P.Window).OfType<DataGridView>().Where(g => g.Visible).ToList();

		/// <summary>Types the text into the cell and leaves it, as the user does.</summary>
		static void Type(DataGridViewCell cell, string text)
		{
			var g = cell.DataGridView;
			g.CurrentCell = cell;
			g.BeginEdit(true);
			g.EditingControl.Text = text;
			g.EndEdit();
			g.CurrentCell = null;
		}
	}
}
