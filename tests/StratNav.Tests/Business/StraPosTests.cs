/*
 * Tests the strategy catalogue's scorecard and cockpit renderers and three editor pages that
 * navigation nodes share. The constructor runs NavBase.Program's static constructor and
 * deserializes the catalogue XML from the config folder next to the test assembly. It then gives
 * dimension K1 soll 5, ist 2 and bedeutung 2. xUnit builds a new instance for each test, so every
 * test starts from that state. Renderers are laid out on a throwaway bitmap, and their table is
 * read back as '|'-separated text. The page tests imitate node navigation: a ToForm/SetData load,
 * then a FromForm/GetData save, before the next object is shown.
 */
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
		/// <summary>
		/// Deserialized again for each test, so edits a test makes to its dimensions don't reach
		/// the others.
		/// </summary>
		readonly Strategien katalog;
		/// <summary>
		/// Passed together with katalog to every renderer and to each groups lookup.
		/// </summary>
		readonly Strategieinventar si = new Strategieinventar();

		public StraPosTests()
		{
			// Runs the program's start-up registration before anything from the catalogue is
			// deserialized or rendered.
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
			var file = Path.Combine(Path.GetDirectoryName(typeof(StraPosTests).Assembly.Location), "config", "NORLEBEX.Strategien.xml");
			using (var s = File.OpenRead(file))
				katalog = (Strategien)new XmlSerializer(typeof(Strategien)).Deserialize(s);
			// Single throws unless exactly one dimension across all groups has nr K1, so a
			// catalogue that drops or duplicates K1 makes every test here fail.
			var k1 = si.groups(katalog).SelectMany(g => g.dimensionen).Single(d => d.nr == "K1");
			k1.soll = 5; k1.ist = 2; k1.bedeutung = 2;
		}

		/// <summary>
		/// The bitmap exists only to supply a Graphics for layout; the cell text is read from the
		/// rendered table, not from pixels.
		/// </summary>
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
			// Perspective K: the row must carry the soll 5 and ist 2 set in the constructor, and
			// Liquidität must be absent.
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
			// The -3 in the expected row is ist minus soll, 2 - 5.
			var r = new RenderSollIst();
			r.SetData(si, katalog);
			// bedeutung 2, soll 5, ist 2; no reading gives no light (-1): 2 * (3 - 1 + (2 + 1) * 0.5) = 7
			var t = Text(r); Assert.True(t.Contains("Kundenzufriedenheit erhöhen|5|2|-3||7"), t);
		}

		[Fact]
		public void RiskPageKeepsRisksAndRemarksWhenSavedAndShownAgain()
		{
			var d = si.groups(katalog).SelectMany(g => g.dimensionen).Single(x => x.nr == "K1");
			d.risikoinventar.list.Add(new Risiko("R1", "Lieferausfall") { Bemerkung = "Zweitlieferant" });
			d.risikoinventar.list.Add(new Risiko("R2", "Preisdruck"));
			// Each SetData/GetData pair is one refresh; doing it twice checks that saving the form
			// back neither duplicates rows nor loses or invents remarks.
			using (var page = new norlebex.StraPos.forms.StrategieRisiken(new[] { "Risiken" }, 0))
			{
				// the node's Refresh: FromForm (GetData), then ToForm (SetData) on the same inventory
				page.SetData(d.risikoinventar, d);
				page.GetData(d.risikoinventar);
				page.SetData(d.risikoinventar, d);
				page.GetData(d.risikoinventar);
			}
			// Expected: R1 with its remark, then R2 with an empty one, with no extra rows after
			// two round trips.
			Assert.Equal("Lieferausfall|Zweitlieferant,Preisdruck|", string.Join(",", d.risikoinventar.list.Select(r => r.Bezeichnung + "|" + r.Bemerkung)));
		}

		[Fact]
		public void MeasuresPageShowsAndSavesTheMeasuresOfTheDimensionShownNext()
		{
			// Local helper: a fresh list of two measures named after the prefix, e.g. A1 and A2.
			Massnahmen Measures(string p) { var m = new Massnahmen(); m.Add(new Massnahme { bezeichnung = p + "1" }); m.Add(new Massnahme { bezeichnung = p + "2" }); return m; }
			Massnahmen a = Measures("A"), b = Measures("B");
			using (var page = new norlebex.StraPos.forms.RisikoPraeventiveMassnahme(new[] { "Maßnahmen" }, 0))
			{
				// Index 1 is selected in list a before the first save. After list b is loaded, the
				// page must show B2 at the same index, and the second save must go into b.
				page.ToForm(teldarel.common.currency.general, a, null);
				((System.Windows.Forms.ListBox)page.Controls.Find("ListBoxMassnahmen", true)[0]).SelectedIndex = 1;
				// the shared page: FromForm of the first dimension's node, then ToForm of the next one's
				page.fromform();
				page.ToForm(teldarel.common.currency.general, b, null);
				Assert.Equal("B2", page.Controls.Find("Bezeichnung", true)[0].Text);
				page.fromform();
			}
			// Both saves left every measure in its own list, in order and unrenamed.
			Assert.Equal("A1,A2,B1,B2", string.Join(",", a.list.Concat(b.list).Select(m => m.bezeichnung)));
		}

		[Fact]
		public void MonitoringPageShowsAndSavesTheKpiOfEachDimensionShownOnIt()
		{
			// The first two dimensions in catalogue order. Only the second gets KPI B; the
			// assertion below expects the first to start empty.
			var dims = si.groups(katalog).SelectMany(g => g.dimensionen).Take(2).ToArray();
			dims[1].strategischekennzahl = "B";
			var doc = new Evdavik.Documents.XMLBasedDocument(new Evdavik.Documents.DocTemplate());
			var kpi = new System.Collections.Generic.List<string>();
			// the shared page: each node shows its dimension, the user names the KPI, leaving the node saves it
			foreach (var node in dims.Select(d => new RisikoUeberwachungNode(doc, d, si, new[] { "Überwachung" }, 0, 0)))
			{
				// The box is taken once per node before ToForm and is then read after ToForm and
				// edited before FromForm.
				var box = ((norlebex.StraPos.forms.RisikoUeberwachung)node.control()).StrategischeKennzahl;
				node.ToForm();
				kpi.Add(box.Text);
				box.Text += "2";
				node.FromForm();
			}
			// The shown values prove each ToForm loaded its own dimension rather than the previous
			// one. The saved values ("" + "2" and "B" + "2") prove each FromForm wrote back to its
			// own dimension.
			Assert.Equal(new[] { "", "B" }, kpi);
			Assert.Equal(new[] { "2", "B2" }, dims.Select(d => d.strategischekennzahl));
		}
	}
}
