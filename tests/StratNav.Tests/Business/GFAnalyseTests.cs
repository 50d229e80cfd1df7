/*
 * Tests the business-field analysis score with question catalogues read from XML files in a
 * "config" folder beside the test assembly. The constructor loads three catalogues into a
 * dictionary-backed stub and sets it as Central's catalogue before each test. The test answers
 * every success-potential question with weight 1 and option 2, stores the fields and answers in a
 * document, and compares the score after changing one answer and for no answers.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using norlebex.GFAnalyse;
using norlebex.GFAnalyse.definition;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>033 business-field analysis: the success potentials are scored with the shipped question catalogue.</summary>
	public class GFAnalyseTests
	{
		class Katalog : IKatalog
		{
			public Dictionary<string, object> Items = new Dictionary<string, object>();
			public T Get<T>(string name) where T : class => Items.TryGetValue(name, out var o) ? o as T : null;
			public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
			public bool ContainsElement(string key) => Items.ContainsKey(key);
			public void AddRange(IEnumerable<IKatalogElement> elements) { }
			public void Add(IKatalogElement element) { }
			public void Clear() { }
			public IKatalogElement this[IDType<Cat> key] => null;
			public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
		}

		static T Config<T>(string key)
		{
			// A missing file makes File.OpenRead throw, and the test class fails in its
			// constructor.
			var dir = Path.Combine(Path.GetDirectoryName(typeof(GFAnalyseTests).Assembly.Location), "config");
			using (var s = File.OpenRead(Path.Combine(dir, key + ".xml")))
				return (T)new XmlSerializer(typeof(T)).Deserialize(s);
		}

		public GFAnalyseTests()
		{
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
			var k = new Katalog();
			k.Items["NORLEBEX.Erfolgspotentiale"] = Config<Erfolgspotentiale>("NORLEBEX.Erfolgspotentiale");
			k.Items["NORLEBEX.Krise"] = Config<Krisenfragen>("NORLEBEX.Krise");
			k.Items["NORLEBEX.Branchenattraktivitaet"] = Config<BranchenAttraktivitaet>("NORLEBEX.Branchenattraktivitaet");
			Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)k);
		}

		[Fact]
		public void SuccessPotentialsScoreFromTheAnswersOfAllBusinessFields()
		{
			var t = new DocTemplate();
			t.RegisterExtension(new GFExtension());
			var doc = new XMLBasedDocument(t);
			var felder = new Geschaeftsfelder();          // one field, index 1
			var ep = new Erfolgspotential();
			foreach (var f in katalog.Erfolgspotentiale.Fragen)
			{
				ep.SetWichtung(f.Nr, 1);
				// Questions asked per business field use the field's index, and all other
				// questions use index 0.
				ep.SetOption(f.Nr, f.PerSGF ? felder[0].index : 0, 2);   // every question answered in the middle
			}
			doc[GFExtension.SGF.Name] = felder;
			doc[GFExtension.EP.Name] = ep;
			// With every answer in the middle, the score is 2 to three decimals.
			Assert.Equal(2f, doc.Get(GFExtension.EP).score(katalog.Erfolgspotentiale, doc.Get(GFExtension.SGF)), 3);
			// Changes question "A" for the one field to option 0.
			ep.SetOption("A", felder[0].index, 0);           // the best option on one question improves the score
			Assert.True(ep.score(katalog.Erfolgspotentiale, felder) < 2f);
			// An Erfolgspotential with no answers scores NaN.
			Assert.True(float.IsNaN(new Erfolgspotential().score(katalog.Erfolgspotentiale, felder)));
		}
	}
}
