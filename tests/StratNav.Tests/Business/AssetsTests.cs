using System;
using System.Linq;
using Evdavik.Inventory;
using Evdavik.TimeSeries;
using norlebex.Assets;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>003 norlebex.Assets: an asset position's events over a plan year.</summary>
	public class AssetsTests
	{
		public class Period { public DateTime startdate, enddate; }

		/// <summary>Risk factor inventory of the test: each factor has a fixed value and growth rate.</summary>
		class Faktoren : IFaktoreninventar
		{
			class Year : IRisikofaktorYear
			{
				public double v, g;
				public double value() => v;
				public double GrowthRate() => g;
			}
			public IRisikofaktor this[string key] => throw new NotSupportedException();
			public IRisikofaktorYear this[string key, int year] => key == "USD" ? new Year { v = 1, g = 1.1 } : new Year { v = 1, g = 1.05 };
			public bool ContainsKey(string key) => true;
		}

		[Fact]
		public void GoldPositionGainsMarketValueAndIncomeOverThePlanYear()
		{
			var gold = new Gold { Startwert = 100, Einstandspreis = 90, Einstandskurs = 1, Ertragssatz = 0.02 };
			gold.Preview.Context = new EventContext
			{
				fi = new Faktoren(),
				plan = new[] { new Period { startdate = new DateTime(2020, 1, 1), enddate = new DateTime(2020, 12, 31) } }
			};
			gold.Preview.ForcedUpdateEventsAndSpots();

			var spots = gold.Preview.Spots;
			var adjusted = Enumerable.Range(0, spots.Count).Select(i => spots[i]).First(s => s.EventLabel == "Marktwertanpassung");
			// setup at 100, gold and USD growth 1.05 * 1.1; income 2% of the mean of 100 and 115.5
			Assert.Equal(115.5, adjusted["Marktwert"], 6);
			Assert.Equal(2.155, adjusted["Ertrag"], 6);
		}

		static SpotList Run(VermoegensPosition position)
		{
			position.Preview.Context = new EventContext
			{
				fi = new Faktoren(),
				plan = new[] { new Period { startdate = new DateTime(2020, 1, 1), enddate = new DateTime(2020, 12, 31) } }
			};
			position.Preview.ForcedUpdateEventsAndSpots();
			return position.Preview.Spots;
		}

		/// <summary>The price reserve at setup is the gain over the cost price (100 at rate 1 over 90 gives 10), and a
		/// fund whose value rose (100 to 105) is not sold automatically.</summary>
		[Fact]
		public void SetupReserveIsTheGainAndARiseIsNotSold()
		{
			Assert.Equal(10, Run(new Gold { Startwert = 100, Einstandspreis = 90, Einstandskurs = 1, Ertragssatz = 0.02 })[1]["NRG"], 6);
			var spots = Run(new FTE { Startwert = 100, Einstandspreis = 90, Ertragssatz = 0.03 });
			Assert.DoesNotContain(Enumerable.Range(0, spots.Count).Select(i => spots[i]), s => s.EventLabel == "Automatischer Verkauf");
			Assert.Equal(105, spots.Current()["Marktwert"], 6);
		}
	}
}
