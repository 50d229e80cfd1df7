using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Render;
using norlebex.StraPos;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>038 balanced scorecard and strategy cockpit over the shipped strategy catalogue.</summary>
	public class StraPosTests
	{
		readonly Strategien katalog;
		readonly Strategieinventar si = new Strategieinventar();

		public StraPosTests()
		{
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
			var file = Path.Combine(Path.GetDirectoryName(typeof(StraPosTests).Assembly.Location), "config", "NORLEBEX.Strategien.xml");
			using (var s = File.OpenRead(file))
				katalog = (Strategien)new XmlSerializer(typeof(Strategien)).Deserialize(s);
			var k1 = si.groups(katalog).SelectMany(g => g.dimensionen).Single(d => d.nr == "K1");
			k1.soll = 5; k1.ist = 2; k1.bedeutung = 2;
		}

		static string Text(TableRenderInfo r)
		{
			using (var bmp = new Bitmap(10, 10))
			using (var g = Graphics.FromImage(bmp))
				r.RenderTable(new RenderLayoutArgs(g, 600, 800, 800, true));
			return r.table.TextString('|');
		}

		[Fact]
		public void ScorecardShowsTheDimensionsOfItsPerspective()
		{
			var r = new RenderScorecard("K", false);
			r.SetData(si, katalog);
			var text = Text(r);
			Assert.Contains("Kundenzufriedenheit erhöhen|5|2", text);
			Assert.Contains("Marktanteil ausbauen", text);
			Assert.DoesNotContain("Liquidität", text);
		}

		[Fact]
		public void CockpitShowsGapAndSteeringNeed()
		{
			var r = new RenderSollIst();
			r.SetData(si, katalog);
			// bedeutung 2, soll 5, ist 2; no reading gives no light (-1): 2 * (3 - 1 + (2 + 1) * 0.5) = 7
			var t = Text(r); Assert.True(t.Contains("Kundenzufriedenheit erhöhen|5|2|-3||7"), t);
		}
	}
}
