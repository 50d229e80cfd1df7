/*
 * Builds an XMLBasedDocument from a DocTemplate carrying the risk, self-rating and overall-rating
 * extensions. The inputs are stored under member names, and the derived members GesamtRatingLight
 * and GesamtRatingLightPlanung are then read back. The document helper holds one risk and the
 * given self-rating. The slider test round-trips a self-rating through SelfRatingNode's form. The
 * last test adds a local Finanzen extension for the financial rating and the external weights,
 * then checks how self-rating, financial grade and risk are combined.
 */
using System.Linq;
using Evdavik.Documents;
using norlebex.Rating;
using norlebex.Risiken;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>036 Rating: the light overall rating from the self-assessment and the risk inventory.</summary>
	public class RatingTests
	{
		/// <summary>
		/// Registers all three extensions before the document is created, then stores a one-risk
		/// inventory and the self-rating under the names the rating reads.
		/// </summary>
		static IDocument Document(SelfRatingData srd)
		{
			var t = new DocTemplate();
			t.RegisterExtension(new RisikoExtension());
			t.RegisterExtension(new SelfRatingExtension());
			t.RegisterExtension(new GesamtRatingExtension());
			var doc = new XMLBasedDocument(t);
			var ri = new Risikoinventar();
			var r = new Risiko { titel = "Forderungsausfall", cat = "M" };
			// Risikoinventar.add takes the risk by ref.
			ri.add(ref r);
			doc[RI.Risikoinventar] = ri;
			doc["RAPRO.Selfrating"] = srd;
			return doc;
		}

		[Fact]
		public void LightRatingIsComputedFromSelfRatingAndRiskInventory()
		{
			var doc = Document(new SelfRatingData { erfolgspotentiale = 2, bankbeziehung = 3, branchen = 4, risiko15 = 7 });
			// Reading this member yields a computed rating object built from the stored members,
			// cast to BaseRatingData.
			var rd = (teldarel.rating.BaseRatingData)doc["GesamtRatingLight"];
			Assert.IsType<RatingDataLight>(rd);
			Assert.Equal(2f, rd.erfolgspotentiale);
			Assert.Equal(4f, rd.branchen);
			// risiko15 was given as 7.
			Assert.Equal(5f, rd.Risiko15);   // the risk score is clamped to 1..5
			Assert.Equal("Forderungsausfall", Assert.Single(rd.risiken()).titel);
			// The planning variant is expected as its own type.
			Assert.IsType<RatingDataLightPlanung>(doc["GesamtRatingLightPlanung"]);
		}

		[Fact]
		public void SelfRatingSlidersStoreInvertedScores()
		{
			var srd = new SelfRatingData { erfolgspotentiale = 1 };
			// Document is set before ToForm so that the form can read the stored self-rating.
			var node = new SelfRatingNode { Document = Document(srd) };
			node.ToForm();
			var form = (SelfRating)node.control();
			// The sliders show 5 minus the score: erfolgspotentiale 1 appears as 4. FromForm
			// applies the same rule, so slider 0 is stored back as risiko15 = 5.
			Assert.Equal(4, form.Erfolgspotentialrating.Value);
			form.Risiken.Value = 0;
			node.FromForm();
			Assert.Equal(5, srd.risiko15);
			// Unchanged, because only the risk slider was moved.
			Assert.Equal(1, srd.erfolgspotentiale);
		}

		/// <summary>The financial rating of the last statement and the external weights of the future potential,
		/// as the company profile (Finanzkennzahlen) and the rating extension (TELDAREL.ZPE) give them.</summary>
		class Finanzen : Extension
		{
			/// <summary>
			/// Both members are declared with AutoCreate off, and the test assigns each of them
			/// itself before reading the rating.
			/// </summary>
			public Finanzen()
			{
				AddSpecification(new MemberSpecification("Finanzkennzahlen", typeof(MehrjahresFinanzrating), "Finanzkennzahlen") { AutoCreate = false });
				AddSpecification(new MemberSpecification("TELDAREL.ZPE", typeof(Zukunftspotential), "ZukunftspotentialExtern") { AutoCreate = false });
			}
		}

		[Fact]
		public void OverallRatingCombinesSelfRatingFinancialRatingAndRisk()
		{
			// BadInfluence 3 with weight 0.5 makes the industry score 4, which lies above 3, enter
			// the future potential as 4.5.
			var options = (RisikoOptions)Evdavik.Aggr.SimOptions.RisikoOptions();
			options.BadInfluence = 3;
			options.BadInfluenceWeight = 0.5;
			var t = new DocTemplate();
			t.RegisterExtension(new RisikoExtension());
			t.RegisterExtension(new SelfRatingExtension());
			t.RegisterExtension(new GesamtRatingExtension());
			t.RegisterExtension(new Finanzen());
			var doc = new XMLBasedDocument(t);
			doc["RAPRO.Selfrating"] = new SelfRatingData { erfolgspotentiale = 2, bankbeziehung = 3, branchen = 4, risiko15 = 2 };
			var z = new Zukunftspotential();
			// The four weights add up to 1.0.
			z["erfolgspotentiale"] = 0.4; z["banken"] = 0.2; z["finanzen"] = 0.3; z["branchen"] = 0.1;
			doc["TELDAREL.ZPE"] = z;
			// one ratio, the equity ratio: grade 1 above 30%, 2 above 20%, 3 above 10%, else 4
			var jt = new Evdavik.Properties.PropertyTemplate<Jahresabschluss>("Ist");
			jt.AddValues(new[] { "ekquote", "EKQAnstieg", "GKRAnstieg" }.Select(n => new Evdavik.Properties.PropertyDataTemplate<double>(n)));
			jt.Initialize();
			var ja = (Jahresabschluss)jt.CreateProvider(true);
			// 0.15 lies between the thresholds 0.2 and 0.1, so the equity ratio gets grade 3.
			ja["ekquote"] = 0.15;
			// The thresholds are listed in falling order, one per grade boundary. A single ratio
			// with weight 1 makes its grade the whole financial grade.
			var kennzahlen = new RatingKennzahlen { kennzahlen = new[] { new RatingKennzahl { member = "ekquote", werte = new[] { 0.3, 0.2, 0.1 }, Weight = 1 } } };
			// Smooth is off, so the financial grade is the plain weighted grade of this one
			// statement.
			doc["Finanzkennzahlen"] = new MehrjahresFinanzrating(new GewichteFinanzrating { Smooth = false }, ja, kennzahlen);

			// Read only after every input member is stored.
			var rd = (teldarel.rating.BaseRatingData)doc["GesamtRatingLight"];

			// Future potential: 0.8 + 0.6 + 0.9 + 0.45 = 2.75, with the financial grade 3 standing
			// in for finances. PoD: with r = 2 and z = 2.75, (2.75 + 2 + 2.75) / 3 = 2.5, which is
			// then passed through R15_To_P.
			Assert.Equal(3, rd.Finanzkennzahlen, 5);
			// future potential: success potentials 2, banks 3, finances 3, industry 4 (above BadInfluence 3: 4.5)
			Assert.Equal(2 * 0.4 + 3 * 0.2 + 3 * 0.3 + 4.5 * 0.1, rd.Zukunftspotential15(), 5);
			// PoD = (Max(r, z) + r + z) / 3 with the self-rated risk r = 2
			Assert.Equal(teldarel.rating.BaseRatingData.R15_To_P((2.75f + 2 + 2.75f) / 3), rd.PoD(), 5);
		}
	}
}
