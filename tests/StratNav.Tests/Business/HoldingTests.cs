using System;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Documents;
using norlebex.Holding;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	public class HoldingTests
	{
		// The holding document member "VC.Holding" as stored: affiliates without an id get consecutive ids
		// (the keys RFMix/RFComponent link the affiliates' risk factors by), weights are kept.
		[Fact]
		public void LoadedAffiliatesGetIdsAndKeepTheirWeights()
		{
			const string xml = "<HoldingData><Affiliate><Filename>a.xml</Filename><Multiplier>0.5</Multiplier></Affiliate>" +
				"<Affiliate><Filename>b.xml</Filename></Affiliate></HoldingData>";
			var data = (HoldingData)new XmlSerializer(typeof(HoldingData)).Deserialize(new StringReader(xml));

			Assert.Equal(new[] { 1, 2 }, data.affiliates.Select(a => a.id));
			Assert.Equal(new[] { 0.5, 1.0 }, data.affiliates.Select(a => a.Multiplier));
			Assert.Equal(2, data.NextId);
		}

		static XMLBasedDocument Unternehmen(double umsatz)
		{
			var doc = new XMLBasedDocument(Gouvernour.Template);
			foreach (var (member, jahr) in new[] { (JA.ISTJAHRESABSCHLUESSE, 2025), (JA.PLANJAHRESABSCHLUESSE, 2026) })
			{
				doc.Get(member).Clear(true); // in place of the new document's year
				var ja = doc.Get(member).CreateJahresabschluss();
				ja["umsatz"] = umsatz; ja["materialaufwand"] = umsatz * 0.6; ja.enddate = new DateTime(jahr, 12, 31);
				doc.Get(member).Add(ja);
			}
			return doc;
		}

		// The group simulation over two subsidiaries (files of the holding document), as the program runs the
		// frame "Holding": one alternative per subsidiary with its own plan fluctuations, the group sums them
		// weighted (a: sales 1000 with 10 % uncertainty, b: 500 weighted 0.5).
		[Fact]
		public void GroupSimulationSumsTheWeightedSubsidiaries()
		{
			SchwankungTests.Dokument();
			if (!Gouvernour.Template.Extensions.OfType<HoldingExtension>().Any())
			{
				Gouvernour.Template.RegisterExtension(new teldarel.uprofil.data.JAExtension());
				Gouvernour.Template.RegisterExtension(new teldarel.uprofil.data.ACExtension());
				Gouvernour.Template.RegisterExtension(new norlebex.Risiken.RisikoExtension());
				Gouvernour.Template.RegisterExtension(new norlebex.UWert.UWExtension());
				Gouvernour.Template.RegisterExtension(new HoldingExtension());
				Gouvernour.Template.CheckInitialConfig();
			}
			var dir = Path.Combine(Path.GetDirectoryName(typeof(HoldingTests).Assembly.Location), "holding");
			Directory.CreateDirectory(dir);
			var xml = "<HoldingData>";
			foreach (var (name, umsatz, gewicht) in new[] { ("a", 1000.0, 1.0), ("b", 500.0, 0.5) })
			{
				var d = Unternehmen(umsatz);
				if (name == "a")
					d.Get(JA.PLANPARAMETER).Planungsunsicherheiten.Add(new norlebex.Risiken.Planungsunsicherheit { name = "umsatz", period = 0, Normal = 0.1 });
				d.XmlDocument = new System.Xml.XmlDocument();
				d.XmlDocument.AppendChild(d.XmlDocument.CreateElement("Unternehmen"));
				d.SaveData();
				d.XmlDocument.Save(Path.Combine(dir, name + ".xml"));
				xml += $"<Affiliate><Filename>{Path.Combine(dir, name + ".xml")}</Filename><Multiplier>{gewicht}</Multiplier></Affiliate>";
			}
			var holding = Unternehmen(0);
			holding["VC.Holding"] = new XmlSerializer(typeof(HoldingData)).Deserialize(new StringReader(xml + "</HoldingData>"));
			Evdavik.Central.Instance.Get(Evdavik.Destiny.Randomizer.Key).Seed = "4711";
			var run = new Evdavik.Aggr.RunSimulation(new HoldingFrame(), holding, new Evdavik.Framework.Simulation.SimSettings(200, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.05 })));
			run.Run();
			Assert.Null(run.Error);
			var ebit = Enumerable.Range(0, 3).Select(a => run.Ergebnisse.Result["EBIT", 0, a]).ToArray();
			Assert.InRange(ebit[0].mabw, 70, 130);
			Assert.Equal(0, ebit[1].mabw, 9);
			Assert.Equal(ebit[0].mw + 0.5 * 200, ebit[2].mw, 6);
			// the valuation's split-year risk (detail calculation on) is measured for the subsidiaries only
			Assert.All(new[] { 0, 1 }, a => Assert.False(double.IsNaN(run.Ergebnisse.Result["RMSplitted", 0, a].mw)));
		}
	}
}
