/*
 * A named scale of rating classes whose bounds must ascend.
 */
namespace teldarel.data
{
	using System.Xml.Serialization;

	public class RatingScale
	{
		[XmlElement("PoD")]
		public RatingClass[] PoDFein { get; set; }

		[XmlAttribute]
		public string name { get; set; }

		public RatingClass Classify(double pod)
		{
			if (double.IsNaN(pod))
				return null;
			for (int i = 0; i < PoDFein.Length; i++) // finde die "kleinste Grenze, die
													// pod unterschreitet"
			{
				// Returns the first class whose bound lies above pod. Values at or above every
				// bound fall into the last class. Example with bounds 1, 5 and 10: a pod of 5 gets
				// the class with bound 10.
				if (pod < PoDFein[i].lowerthan)
					return PoDFein[i];
			}
			return PoDFein[PoDFein.Length - 1];
		}

		public string selfcheck()
		{
			// Because the check starts at 0, it also rejects a first bound that is zero or
			// negative.
			double mysign = 0;
			for (int i = 0; i < PoDFein.Length; i++)
			{
				if (mysign >= PoDFein[i].lowerthan)
					return "PoD-Klassen nicht aufsteigend";
				mysign = PoDFein[i].lowerthan;
			}

			return string.Empty;
		}
	}
}
