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
		static IDocument Document(SelfRatingData srd)
		{
			var t = new DocTemplate();
			t.RegisterExtension(new RisikoExtension());
			t.RegisterExtension(new SelfRatingExtension());
			t.RegisterExtension(new GesamtRatingExtension());
			var doc = new XMLBasedDocument(t);
			var ri = new Risikoinventar();
			var r = new Risiko { titel = "Forderungsausfall", cat = "M" };
			ri.add(ref r);
			doc[RI.Risikoinventar] = ri;
			doc["RAPRO.Selfrating"] = srd;
			return doc;
		}

		[Fact]
		public void LightRatingIsComputedFromSelfRatingAndRiskInventory()
		{
			var doc = Document(new SelfRatingData { erfolgspotentiale = 2, bankbeziehung = 3, branchen = 4, risiko15 = 7 });
			var rd = (teldarel.rating.BaseRatingData)doc["GesamtRatingLight"];
			Assert.IsType<RatingDataLight>(rd);
			Assert.Equal(2f, rd.erfolgspotentiale);
			Assert.Equal(4f, rd.branchen);
			Assert.Equal(5f, rd.Risiko15);   // the risk score is clamped to 1..5
			Assert.Equal("Forderungsausfall", Assert.Single(rd.risiken()).titel);
			Assert.IsType<RatingDataLightPlanung>(doc["GesamtRatingLightPlanung"]);
		}

		[Fact]
		public void SelfRatingSlidersStoreInvertedScores()
		{
			var srd = new SelfRatingData { erfolgspotentiale = 1 };
			var node = new SelfRatingNode { Document = Document(srd) };
			node.ToForm();
			var form = (SelfRating)node.control();
			Assert.Equal(4, form.Erfolgspotentialrating.Value);
			form.Risiken.Value = 0;
			node.FromForm();
			Assert.Equal(5, srd.risiko15);
			Assert.Equal(1, srd.erfolgspotentiale);
		}
	}
}
