/*
 * Tests the rules-of-thumb module, where each rule lists strategy ids in its action and the goals
 * chosen in a document select the recommended strategies. The constructor runs before each test
 * and publishes the deserialized two-rule catalogue in Central through a stub. Document stores the
 * chosen goal ids as FRData under "NORLEBEX.FR". Report checks the recommendation node is
 * printable, lays out its table and returns the text with '|' between cells. The last test moves
 * the goals through the selection form and back.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using Evdavik.Render;
using norlebex.FRegeln;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>022 Faustregeln: the goals chosen in the document give the recommended strategies.</summary>
	public class FRegelnTests
	{
		/// <summary>
		/// Both rules name s1, and rule 2 has two spaces before s3. The expected report still lists
		/// each strategy once, with no blank entry.
		/// </summary>
		const string Catalogue =
			"<faustregeln>" +
			"<regel id='1' title='Wachstum' action='s2 s1' />" +
			"<regel id='2' title='Kosten senken' action='s1  s3' />" +
			"<strategie id='s1' title='Vertrieb ausbauen'>Mehr Vertrieb.</strategie>" +
			"<strategie id='s2' title='Neue Märkte'>Neue Märkte erschließen, auch im Ausland.</strategie>" +
			"<strategie id='s3' title='Einkauf'>Einkauf bündeln und Lieferanten vergleichen.</strategie>" +
			"</faustregeln>";

		class Katalog : IKatalog
		{
			public Faustregeln Regeln;
			public T Get<T>(string name) where T : class => name == "NORLEBEX.Faustregeln" ? Regeln as T : null;
			public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
			/// <summary>
			/// ContainsElement is true even before Regeln is set.
			/// </summary>
			public bool ContainsElement(string key) => key == "NORLEBEX.Faustregeln";
			public void AddRange(IEnumerable<IKatalogElement> elements) { }
			public void Add(IKatalogElement element) { }
			public void Clear() { }
			public IKatalogElement this[IDType<Cat> key] => null;
			public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
		}

		public FRegelnTests()
		{
			// the program's services (translator, ...) as at start-up
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
			var regeln = (Faustregeln)new XmlSerializer(typeof(Faustregeln)).Deserialize(new StringReader(Catalogue));
			Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog { Regeln = regeln });
		}

		static IDocument Document(params int[] goals)
		{
			var t = new DocTemplate();
			t.RegisterExtension(new FRExtension());
			var doc = new XMLBasedDocument(t);
			doc["NORLEBEX.FR"] = new FRData(goals);
			return doc;
		}

		static string Report(IDocument doc)
		{
			var node = new ReportFaustregelnEmpfehlungNode { Document = doc };
			string comment = null;
			// Printable must be true before rendering; with no goal chosen it is false.
			Assert.True(node.Printable(ref comment));
			var p = node.CreateRenderInfo(true);
			node.SetData(p);
			var r = (RenderFaustregelnEmpfehlung)p[0];
			using (var bmp = new Bitmap(10, 10))
			using (var g = Graphics.FromImage(bmp))
				r.RenderTable(new RenderLayoutArgs(g, 600, 800, 800, true));
			return r.table.TextString('|');
		}

		[Fact]
		public void ChosenGoalsGiveTheirStrategiesAsRecommendationReport()
		{
			string text = Report(Document(1, 2));
			// header, then pairs of rows (titles, texts); the strategies s1, s2, s3 (each once) ordered by text length
			Assert.Equal("Handlungsempfehlungen\r\nVertrieb ausbauen||Neue Märkte\r\nMehr Vertrieb.||Neue Märkte erschließen, auch im Ausland.\r\n" +
				"Einkauf||\r\nEinkauf bündeln und Lieferanten vergleichen.||\r\n", text);
		}

		[Fact]
		public void NoChosenGoalMeansNoReportPage()
		{
			var node = new ReportFaustregelnEmpfehlungNode { Document = Document() };
			string comment = null;
			Assert.False(node.Printable(ref comment));
		}

		[Fact]
		public void GoalSelectionFormKeepsTheTickedGoals()
		{
			var node = new ReportFaustregelnNode { Document = Document(2) };
			node.ToForm();
			// ziele follows the goal order, so goal 2 is at index 1.
			var form = (norlebex.FRegeln.forms.FaustregelnZiele)node.control();
			Assert.False(form.ziele[0].cb.Checked);
			Assert.True(form.ziele[1].cb.Checked);
			form.ziele[0].cb.Checked = true;
			// FromForm writes the ticked goals back in order, giving 1 and 2.
			node.FromForm();
			Assert.Equal(new[] { 1, 2 }, ((FRData)node.Document["NORLEBEX.FR"]).items);
		}
	}
}
