using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using norlebex.Wind;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Entries of the sixth configuration's wind park pages as a user makes them (the park of WindSimulationTests).</summary>
	[Collection("Program6")]
	public class WindInputTests
	{
		readonly ProgramFixture6 F;
		public WindInputTests(ProgramFixture6 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>
		/// Three plan years, the investment of 380,000 in the first quarter, two 1-MW turbines from the park's start, wind 2000 h and
		/// a price of 50, no costs: 200,000 a year. The efficiency "Anlaufleistung" entered on the cluster's page as 0.5 (min, plan,
		/// max) in its operating years 1 to 3 halves it, and at 10 % the present value is
		/// 100,000 * (1/1.1 + 1/1.1² + 1/1.1³) - 380,000 = -131,314.80 (117,370.40 at full capacity).
		/// </summary>
		[Fact]
		public void Efficiency_EnteredOnTheClustersPage_HalvesTheTurnover() => F.Run(typeof(WindInputTests), nameof(Efficiency_));
		static void Efficiency_()
		{
			TreeWalkTests.DocumentWithData();
			P.Ui(() =>
			{
				Doc.Get(norlebex.IZ.IZExtension.Data).Diskontzins = 0.10;
				var park = (Windpark)Doc["NORLEBEX.Wind"];
				(park.StartPoint, park.MaxYears, park.PowerOfDevices, park.Investitionssumme) = (new DateTime(2030, 1, 1), 3, 1, 380000);
				park.kostenstruktur.positionen.Clear();
				park.Szenarien[0].InvSpread = new[] { 1.0 };
				var cl = park.Szenarien[0].cluster[0];
				(cl.Inbetriebnahme, cl.Betriebsdauer, cl.NumberOfDevices) = (park.StartPoint, 20, 2);
				var fi = Doc.Get(norlebex.Risikofaktor.RF.RFI);
				foreach (var (id, y) in new[] { ("Wind", 2000.0), ("Strompreis", 50.0) })
				{ var rf = fi.CurrentSzenario[id]; rf.Chain.Validate(rf.Parameter); rf.Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] = y; }
			});
			P.Select("Cluster 1");
			P.Ui(() =>
			{
				var grid = ProgramHost.All(P.Window).OfType<DataGridView>().Single(g => g.Visible && g.Columns.Contains("plan"));
				foreach (var (col, value) in new[] { ("min", (object)0.5), ("plan", 0.5), ("max", 0.5), ("validto1", 3) })
					grid.Rows[0].Cells[col].Value = value;
			});
			var run = StratNavCommandTests.SimulateCommand();
			Assert.Null(run.Error);
			Assert.Equal(-131314.80, run.Ergebnisse.Result["Barwert", 0, 0].mw, 2);
		}

		/// <summary>"Interner Zins": an empty box or "abc" is marked as the statement pages mark it and the rate keeps its value; a number is taken.</summary>
		[Fact]
		public void InternerZins_NoNumber_IsMarkedAndNotTaken() => F.Run(typeof(WindInputTests), nameof(InternerZins_));
		static void InternerZins_()
		{
			TreeWalkTests.DocumentWithData();
			P.Select("Interner Zins");
			P.Ui(() =>
			{
				var page = ((Evdavik.Nodes.FormNode)P.Program.CurrentNode).control();
				var marks = page.GetType().GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Select(f => f.GetValue(page)).OfType<ErrorProvider>().Single();
				var box = ProgramHost.All(page).OfType<Evdavik.BaseCtrl.PercentBox>().First(); // Diskontierungszins
				var zins = Doc.Get(norlebex.IZ.IZExtension.Data);
				var before = zins.Diskontzins;
				foreach (var (text, mark, rate) in new[] { ("", "Bitte eine Zahl eingeben: ", before), ("abc", "Bitte eine Zahl eingeben: abc", before), ("12", "", 0.12) })
				{
					box.Text = text;
					typeof(Control).GetMethod("OnValidating", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(box, new object[] { new System.ComponentModel.CancelEventArgs() });
					Assert.Equal(mark, marks.GetError(box));
					Assert.Equal(rate, zins.Diskontzins, 10);
				}
			});
		}
	}
}
