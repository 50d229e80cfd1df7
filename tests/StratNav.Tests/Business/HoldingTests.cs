using System.IO;
using System.Linq;
using System.Xml.Serialization;
using norlebex.Holding;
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
	}
}
