using System.Linq;
using Evdavik;
using Evdavik.Documents;
using teldarel.data;
using teldarel.KRahmen;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>051 teldarel.KRahmen: credit line from the weighted collateral and earnings of an annual statement.</summary>
	public class KRahmenTests
	{
		// the program's services are registered by NavBase.Program's static constructor, as at start-up
		public KRahmenTests() => System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);

		static readonly string[] Positionen = { "mobileSA", "immobileSA", "andereAnlagen", "geleisteteAnzahlungenSA", "forderungen",
			"vorratsvermoegen", "wertpapiereUV", "liquideMittel", "fremdkapital", "EBIT", "freecashflow", "Jahresueberschuss" };

		static JAConfig.JAData Funktion(string name, string function)
		{
			var a = new System.Xml.XmlDocument().CreateAttribute("function");
			a.Value = function;
			return new JAConfig.JAData { name = name, attributes = new[] { a } };
		}

		/// <summary>A document with the calculator's weights (KRExtension hooks the formula functions) as the current document,
		/// and a statement whose positions maxSicherheit/maxVerschuldung are the calculator's functions.</summary>
		static Jahresabschluss Abschluss(double ebit)
		{
			var t = new DocTemplate();
			t.RegisterExtension(new KRExtension());
			var doc = new XMLBasedDocument(t);
			doc[KR.Kreditrahmen] = new Kreditrahmen { mobileSA = 0.5, immobileSA = 0.7, forderungen = 0.6, liquidemittel = 1, EBIT = 3, FCF = 2, gewinn = 1 };
			Central.Instance.Set(Only.CurrentDocumentInformation, (IDocumentInformation)new Evdavik.BasicApp.CurrentDocument { Document = doc });

			var cfg = new teldarel.MJPlanung.JAConfigN
			{
				DatenList = new[] { new JAConfig.DataSection { name = "Ist", data = Positionen.Select(p => new JAConfig.JAData { name = p })
					.Concat(new[] { Funktion("maxSicherheit", "MaxKreditrahmenSicherheit"), Funktion("maxVerschuldung", "MaxKreditrahmenVerschuldung") }).ToArray() } },
			};
			var ja = new Jahresabschluesse(Evdavik.Aggr.TemplateLoader.Build(cfg).isttemplate).CreateJahresabschluss();
			ja["mobileSA"] = 100000; ja["immobileSA"] = 200000; ja["forderungen"] = 40000; ja["liquideMittel"] = 10000;
			ja["EBIT"] = ebit; ja["freecashflow"] = 20000; ja["Jahresueberschuss"] = 30000;
			ja["fremdkapital"] = 100000;
			return ja;
		}

		[Fact]
		public void CreditLineComesFromWeightedCollateralAndEarnings()
		{
			var ja = Abschluss(50000);

			Assert.Equal(50000 + 140000 + 24000 + 10000, ja["maxSicherheit"], 6);
			Assert.Equal(150000 + 40000 + 30000, ja["maxVerschuldung"], 6);
			Assert.Equal(124000, new Kreditrahmen { mobileSA = 0.5, immobileSA = 0.7, forderungen = 0.6, liquidemittel = 1 }.SicherheitRest(ja), 6); // less the debt
		}

		[Fact]
		public void LossesGiveNoNegativeCreditLine()
		{
			var ja = Abschluss(-100000);

			Assert.Equal(0, ja["maxVerschuldung"], 6);   // -300000 + 40000 + 30000 clamped at 0
		}
	}
}
