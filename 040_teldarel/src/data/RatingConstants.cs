/*
 * Forms the root of the XML rating configuration. It holds figure groups, matrices, scales, a show
 * matrix and two Zukunftspotential settings. selfcheck returns an empty string when every check
 * passes; otherwise it returns the first scale error or the messages of all figure groups joined
 * together. sup and fkr() read groups 0 and 1, so they depend on selfcheck having confirmed that
 * there are at least two groups.
 */
namespace teldarel.data
{
	using System;
	using System.Text;
	using System.Xml.Serialization;

	public class RatingConstants
	{
		[XmlElement("RatingKennzahlen")]
		public RatingKennzahlen[] constants { get; set; }

		[XmlElement("RatingMatrix")]
		public RatingMatrix[] RatingMatrix { get; set; }

		[XmlElement("RatingScale")]
		public RatingScale[] RatingScales { get; set; }

		public ShowMatrix ShowMatrix { get; set; }

		public Zukunftspotential ZukunftspotentialExtern { get; set; }

		public Zukunftspotential ZukunftspotentialIntern { get; set; }

		public RatingScale Scale(string name)
		{
			foreach (RatingScale scale in RatingScales)
				if (string.Equals(name, scale.name, StringComparison.OrdinalIgnoreCase))
					return scale;

			// An unmatched name falls back to the first scale. A null RatingScales or an empty one
			// throws.
			return RatingScales[0];
		}

		public string selfcheck()
		{
			if (constants == null)
				return "Keine Rating Konstanten gefunden";

			if (constants.Length < 2)
				return "Nicht genügend Rating Constanten gefunden";

			if (RatingScales == null || RatingScales.Length == 0)
				return "PoD nicht klassifiziert";

			// Checking stops at the first faulty scale, but the messages of all figure groups are
			// collected.
			for (int i = 0; i < RatingScales.Length; i++)
			{
				string s = RatingScales[i].selfcheck();
				if (s != "")
					return s;
			}

			// The result stays empty only when no figure group reports a problem.
			StringBuilder sb = new StringBuilder();
			foreach (RatingKennzahlen constant in constants)
				sb.Append(constant.selfcheck());
			return sb.ToString();
		}

		public RatingKennzahlen fkr(int index)
		{
			return constants[index];
		}

		public RatingKennzahlen fkr()
		{
			return constants[1];
		}

		public RatingKennzahlen sup()
		{
			return constants[0];
		}
	}
}
