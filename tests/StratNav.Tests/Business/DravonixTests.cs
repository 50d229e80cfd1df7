using System.Collections.Generic;
using System.Linq;
using Dravonix;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>055 Dravonix: the risk-register import checked against the department catalogue, the report tree by ErgebnisType.</summary>
	public class DravonixTests
	{
		class Katalog : IKatalog
		{
			public TalneTroKatalog Ressorts;
			public T Get<T>(string name) where T : class => name == "Dravonix.Ressorts" ? Ressorts as T : null;
			public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
			public bool ContainsElement(string key) => key == "Dravonix.Ressorts" && Ressorts != null;
			public void AddRange(IEnumerable<IKatalogElement> elements) { }
			public void Add(IKatalogElement element) { }
			public void Clear() { }
			public IKatalogElement this[IDType<Cat> key] => null;
			public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
		}

		// the catalogue as shipped in 079_StratNav/config/Dravonix.Ressorts.xml
		const string Xml = "<TalneTro><Ressort name=\"R1\" Label=\"Ressort 1\"><HA name=\"HA1\" Label=\"Hauptabteilung 1\">"
			+ "<Abteilung name=\"A1\" Label=\"Abteilung 1\" /></HA></Ressort></TalneTro>";

		static TalneTroKatalog Catalogue()
		{
			var k = (TalneTroKatalog)new System.Xml.Serialization.XmlSerializer(typeof(TalneTroKatalog)).Deserialize(new System.IO.StringReader(Xml));
			Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog { Ressorts = k });
			return k;
		}

		static object[] Row(string abteilung, double wkt, string typ, double min, double plan, double max)
		{
			var r = new object[30];
			r[0] = 1.0; r[1] = "P1"; r[2] = "Einkauf"; r[3] = "RK1"; r[4] = "Lieferausfall"; r[7] = abteilung;
			r[10] = wkt; r[11] = typ; r[12] = min; r[13] = plan; r[14] = max; r[16] = 3.0;
			r[21] = "M1"; r[22] = "Zweitlieferant"; r[23] = 500.0;
			return r;
		}

		static object[,] Table(params object[][] rows)
		{
			var t = new object[rows.Length, 30];
			for (int i = 0; i < rows.Length; i++) for (int c = 0; c < 30; c++) t[i, c] = rows[i][c];
			return t;
		}

		[Fact]
		public void ImportKeepsValidRowsOfCatalogueDepartments()
		{
			Catalogue();
			var imp = new DravonixImportExcel(Table(
				Row("A1", 0.2, "", 100, 200, 400),
				Row("X9", 0.2, "", 100, 200, 400),     // department not in the catalogue
				Row("A1", 1.5, "", 100, 200, 400),     // probability above 1
				Row("A1", 0.2, "", 300, 200, 400),     // triangle min above plan
				Row("A1", 0.2, "G", 300, 0, 400)), "A6:AD10"); // uniform: plan ignored
			imp.Run();
			Assert.Equal(2, imp.source.Count);
			var x = imp.source[0];
			Assert.Equal(new object[] { "P1", "RK1", "Lieferausfall", "A1", false, 0.2, 400.0, 3.0, "M1", 500.0 },
				new object[] { x.ProzessID, x.RiskID, x.RisikoName, x.Abteilung, x.DoNotUse, x.EintrWahrscheinlkeit, x.FinanzSchadenMax, x.RepIndex, x.MassnahmenID, x.PraeKosten });
			Assert.True(imp.source[1].Gleichverteilt);
		}

		[Fact]
		public void CatalogueGivesTheTotalOfAllRessorts()
		{
			var k = Catalogue();
			Assert.Same(k, DravonixExtension.Katalog);
			Assert.True(k.ContainsAbteilung("A1"));
			Assert.False(k.ContainsAbteilung("HA1"));
			Assert.Equal("__AO__", k.Formulas().Last().Name);
		}

		[Fact]
		public void RessortReportShowsHAReportsOrDepartmentGroups()
		{
			var r = Catalogue().Ressorts[0];
			var withHA = new ReportKatalogRessortReport(r, ErgebnisType.All);
			Assert.IsType<ReportKatalogHAReport>(withHA.Nodes[0]);
			Assert.Equal("Abteilung 1", withHA.Nodes[0].Nodes[0].Text);
			var onlyAbt = new ReportKatalogRessortReport(r, ErgebnisType.Ressorts | ErgebnisType.Abteilungen);
			Assert.IsType<ReportKatalogHA>(onlyAbt.Nodes[0]);
			Assert.Empty(new ReportKatalogRessortReport(r, ErgebnisType.Ressorts).Nodes);
		}
	}
}
