/*
 * Exercises the wind park model through a document built on a stub catalogue. The extension
 * creates the park under its document key, the tree nodes follow its scenarios and clusters, the
 * forms fill the cluster costs, and the park is round-tripped through XML. Two calculations are
 * checked against numbers worked out by hand. Document must run before anything reads the
 * catalogue, because it puts the stub into the shared central registry that later lookups in the
 * test go through. The WinForms grids, trees and pages are created without a window being shown,
 * apart from the controls each test drives directly.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using norlebex.IZ;
using norlebex.Wind;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>088 wind park (with 049 Investition): park, scenarios and clusters in the tree; internal rate.</summary>
	public class WindTests
	{
		/// <summary>
		/// Catalogue stub that knows one entry, the cost template name, and answers it with Park.
		/// Any other name gives null, and the write members do nothing, so the extension sees
		/// either the given template or no template at all.
		/// </summary>
		class Katalog : IKatalog
		{
			public Windpark Park;
			public T Get<T>(string name) where T : class => name == "NORLEBEX.Kosten" ? Park as T : null;
			public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
			/// <summary>
			/// Reports the entry only while Park is set. When Document gets null, the park starts
			/// with its own default positions, the material, wartung and reinigung checked in the
			/// first test.
			/// </summary>
			public bool ContainsElement(string key) => key == "NORLEBEX.Kosten" && Park != null;
			public void AddRange(IEnumerable<IKatalogElement> elements) { }
			public void Add(IKatalogElement element) { }
			public void Clear() { }
			public IKatalogElement this[IDType<Cat> key] => null;
			public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
		}

		static IDocument Document(Windpark vorlage, Extension ext)
		{
			// Runs the program class's static constructor up front, so whatever it sets up exists
			// before the catalogue service is replaced below.
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
			// Central.Instance is static, so each call replaces whatever catalogue the previous
			// test set.
			Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog { Park = vorlage });
			var t = new DocTemplate();
			t.RegisterExtension(ext);
			// The document builds its content through the registered extension, so the park is
			// reached afterwards by indexing the document with the extension's key.
			return new XMLBasedDocument(t);
		}

		[Fact]
		public void ParkNodeShowsTheScenariosAndClustersEntered()
		{
			var doc = Document(null, new norlebex.Wind.WindExtension());
			var node = new ParkNode { Document = doc };
			var park = (Windpark)doc["NORLEBEX.Wind"];
			Assert.Equal(new[] { "material", "wartung", "reinigung" }, park.kostenstruktur.positionen.Select(k => k.id));

			// Index 0 is the default scenario, and its first child is the default cluster.
			var sz = (SzenarioNode)node.Nodes[0];
			Assert.Equal("Szenario 1", sz.Text);
			Assert.Equal("Cluster 1", sz.Nodes[0].Text);

			// a scenario and a cluster entered in the forms appear in the tree
			park.Szenarien.Add(new Szenario { name = "Szenario 2", wkt = 0.5 });
			park.Szenarien[1].cluster.Add(new Cluster { name = "Nord", NumberOfDevices = 4 });
			// No refresh is called between adding to the park's lists and counting the nodes, so
			// the nodes must follow those lists directly.
			Assert.Equal(2, node.Nodes.Count);
			Assert.Equal("Nord", ((ClusterNode)node.Nodes[1].Nodes[0]).Cluster.name);
		}

		/// <summary>The scenarios share one page: a cluster double-clicked on the second scenario's page selects that cluster's node.</summary>
		[Fact]
		public void ClusterClickedOnTheSecondScenariosPageSelectsItsNode()
		{
			var doc = Document(null, new norlebex.Wind.WindExtension());
			var node = new ParkNode { Document = doc };
			var park = (Windpark)doc["NORLEBEX.Wind"];
			park.Szenarien.Add(new Szenario { name = "Szenario 2", wkt = 0.5 });
			park.Szenarien[1].cluster.Add(new Cluster { name = "Nord", NumberOfDevices = 4 });
			// The node must sit in a TreeView for SelectedNode to mean anything.
			var tree = new System.Windows.Forms.TreeView();
			tree.Nodes.Add(node);
			// Every scenario loads the shared page once before the second scenario is asked for
			// it, so the click below lands on a page already filled for other scenarios.
			foreach (SzenarioNode sz in node.Nodes) { sz.control(); sz.ToForm(); }
			var page = ((SzenarioNode)node.Nodes[1]).control();
			// OnChildClicked is non-public, so reflection calls it the way a double-click on the
			// second scenario's first cluster would.
			typeof(FormSzenario).GetMethod("OnChildClicked", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(page, new object[] { park.Szenarien[1].cluster[0] });
			Assert.Same(node.Nodes[1].Nodes[0], tree.SelectedNode);
		}

		[Fact]
		public void ClusterFormTakesTheCostsOfTheClusterScope()
		{
			var doc = Document(null, new norlebex.Wind.WindExtension());
			var node = new ParkNode { Document = doc };
			var cn = (ClusterNode)node.Nodes[0].Nodes[0];
			// control() creates the page, and ToForm, called after it, fills the cluster's cost
			// entries checked below.
			cn.control();
			cn.ToForm();
			// the three default cost positions are cluster-wide: each gets an entry of the cluster
			Assert.Equal(new[] { "material", "wartung", "reinigung" }, cn.Cluster.__Costs.Select(k => k.id));
		}

		[Fact]
		public void NewParkCopiesTheCostStructureOfTheCatalogueTemplate()
		{
			var vorlage = new Windpark();
			vorlage.kostenstruktur.Add(new KostenDef { id = "pacht", label = "Pacht", scope = Scope.park });
			var park = (Windpark)Document(vorlage, new norlebex.Wind.WindExtension())["NORLEBEX.Wind"];
			Assert.Equal("pacht", park.kostenstruktur.positionen.Single().id);
			// NotSame shows the position is copied rather than shared, so edits in the park leave
			// the catalogue template untouched.
			Assert.NotSame(vorlage.kostenstruktur.positionen[0], park.kostenstruktur.positionen[0]);
		}

		[Fact]
		public void ParkIsSavedWithItsScenariosAndClusters()
		{
			var park = (Windpark)Document(null, new norlebex.Wind.WindExtension())["NORLEBEX.Wind"];
			park.Szenarien[0].cluster[0].NumberOfDevices = 7;
			// Plain XmlSerializer round trip. The 7 devices and the cluster scope of the second
			// default position, wartung, must both survive it.
			var xs = new System.Xml.Serialization.XmlSerializer(typeof(Windpark));
			var sw = new System.IO.StringWriter();
			xs.Serialize(sw, park);
			var back = (Windpark)xs.Deserialize(new System.IO.StringReader(sw.ToString()));
			Assert.Equal(7, back.Szenarien.Single().cluster.Single().NumberOfDevices);
			Assert.Equal(Scope.cluster, back.kostenstruktur.positionen[1].scope);
		}

		/// <summary>
		/// Exposes the protected OnCellValidated so a test can raise cell validation without a user
		/// editing the grid.
		/// </summary>
		class Grid : System.Windows.Forms.DataGridView { public void RaiseCellValidated(int column, int row) => OnCellValidated(new System.Windows.Forms.DataGridViewCellEventArgs(column, row)); }

		[Fact]
		public void AscendingValidatorMarksARowEditedOutOfOrder()
		{
			var grid = new Grid();
			grid.Columns.Add("min", "Minimum");
			grid.Columns.Add("max", "Maximum");
			new AscendingValidator<double>(grid, grid.Columns[0], grid.Columns[1]);
			grid.Rows.Add(5.0, 3.0);
			// Validating the maximum cell (column 1) of row 0, where 5 is followed by 3, puts the
			// error on the minimum cell in column 0.
			grid.RaiseCellValidated(1, 0);
			Assert.Equal("Werte müssen aufsteigend sein", grid.Rows[0].Cells[0].ErrorText);
		}

		[Fact]
		public void InvestitionStartsWithOneSubProject()
		{
			// The investment extension uses its own document key and default names, but the same
			// park type.
			var park = (Windpark)Document(null, new norlebex.Investition.WindExtension())["NORLEBEX.Investition"];
			Assert.Equal("Teilprojekt 1", park.Szenarien.Single().cluster.Single().name);
		}

		[Fact]
		public void InternalRateMakesThePresentValueZero()
		{
			// 100 invested at the start, 60 back at the end of each of two years: 13.07 %
			double[] fcf = { 60, 60 }, inv = new double[8];
			inv[0] = 100;
			// The present value −100 + 60/(1+r) + 60/(1+r)² is zero at r ≈ 0.1307: 60/1.1307 ≈
			// 53.06 plus 60/1.2785 ≈ 46.93 gives 99.99.
			double iz = InternerZinsfuss.ComputeQuartal(fcf, inv, -0.999999, 0.5);
			Assert.Equal(0.1307, iz, 4);
			// Barwert at the rate found returns zero to six places, which ties the two methods
			// together.
			Assert.Equal(0, InternerZinsfuss.Barwert(fcf, inv, iz, 0.25), 6);
			// at 5 % discounting the project is worth 11.56
			Assert.Equal(11.56, InternerZinsfuss.Barwert(fcf, inv, 0.05, 0.25), 2);
		}

		/// <summary>
		/// A cluster commissioned on 1 April (0.75 of the year after it), the market price rising from 48 to 64 over the year past the
		/// minimum price 50 at 0.125, one unit of capacity in both years, wind 1: before commissioning the mean of max(50, price) over
		/// [0, 0.25] is 50.5, after it the market price's mean over [0.25, 1] is 58, so 0.25 * 50.5 + 0.75 * 58 = 56.125.
		/// </summary>
		[Fact]
		public void TurnoverAfterMidYearCommissioningTakesTheHigherMarketPrice()
		{
			// Local factories: a cluster buffer with one cluster whose capacity is 1, and fixed
			// samplers that return the given number.
			ISampler Capacity() { var c = new SchadensverteilungCluster.ClusterBuffer(1, null); c.PerCluster[0] = 1; return c; }
			ISampler Value(double x) => new SimpleSampler(null) { number = x };
			var rp = new RandomParameter { PeriodicPolls = new IPoll[]
				{ new PeriodSample(new[] { Capacity(), Value(48), Value(1) }), new PeriodSample(new[] { Capacity(), Value(64), Value(1) }) } };
			rp.SetPeriod(1);
			// Single-scenario arrays carry the commissioning share 0.75 and the minimum price 50
			// from the summary above.
			var umsatz = new TurnoverDailyPerSzenario(1, new Int<Dispenser>(2), new Int<Dispenser>(0), new Int<Dispenser>(1),
				new[] { 0.75 }, new[] { 50.0 }, new[] { 50.0 });
			Assert.Equal(56.125, umsatz.Compute(rp), 6);
		}
	}
}
