/*
 * Registers the Windpark document member under "NORLEBEX.Wind" with AutoCreate and a catalog
 * config file "NORLEBEX.Kosten" of the same type. When the member is created, CreateDataObject
 * fills a new Windpark's cost and efficiency structures, either from that catalog entry or from
 * built-in defaults. It then gives the park one starting scenario holding one cluster.
 */
using Evdavik.BaseData;
using Evdavik.Infrastructure.Attributes;
using Evdavik;

using norlebex.Risiken;

namespace norlebex.Wind
{
	[Extension ("Wind", "Wind")]
	[ConfigFile ("NORLEBEX.Kosten", "Kosten Windpark", typeof (Windpark))]
	public class WindExtension : Extension
	{
		public WindExtension ()
		{
			m_DisplayName = "Windpark";

			AddSpecification
				(new MemberSpecification ("NORLEBEX.Wind", typeof (Windpark), "Windpark")
				 {AutoCreate = true}
				);
		}

		public override void OnLoad ()
		{
			base.OnLoad ();
		}

		public override object CreateDataObject (IWritableDocument doc, IDocumentMemberSpecification m)
		{
			var result = new Windpark ();

			// A null result means no "NORLEBEX.Kosten" entry is in the catalog, so the hard-coded
			// defaults below are used instead.
			Windpark parkKonfig = Central.Instance.Get<IReadOnlyCatalog> (Sole.Catalog).Get<Windpark> ("NORLEBEX.Kosten");
			if (parkKonfig == null)
			{
				result.kostenstruktur.Add
					(new KostenDef
						{id = "material"
						, label = "Materialaufwand"
						, RF = "Wind"
						, scope = Scope.cluster
						});

				result.kostenstruktur.Add
					(new KostenDef
						{ id = "wartung"
						, label = "Wartung"
						, RF = "Inflation"
						, scope = Scope.cluster
						});

				result.kostenstruktur.Add
					(new KostenDef
						{ id = "reinigung"
						, label = "Reinigung"
						, RF = ""
						, scope = Scope.cluster
						});

				result.wirkungsgradstruktur.Add
					(new WirkungsgradDef
						{ id = "hochlauf"
						, label = "Anlaufleistung"
						, scope = Scope.cluster
						, DefaultValidFrom = 0
						, DefaultValidTo = 0
						});
			}
			else
			{
				// Entries are added as clones rather than the catalog object's own instances.
				foreach (var kv in parkKonfig.kostenstruktur.positionen)
					result.kostenstruktur.Add ((KostenDef) kv.Clone ());

				foreach (var kv in parkKonfig.wirkungsgradstruktur.positionen)
					result.wirkungsgradstruktur.Add ((WirkungsgradDef) kv.Clone ());
			}

			result.Szenarien.Add (new Szenario { wkt = 1, name = "Szenario 1"});
			// Index 0 is the scenario added just above. Commissioning is three years after today,
			// and operation then runs for 30 years.
			result.Szenarien[0].cluster.Add (new Cluster () {Inbetriebnahme = System.DateTime.Today.AddYears(3), Betriebsdauer = 30, name="Cluster 1"});

			return result;
		}
	}
}
