/*
 * A titled group of rated figures with a hint text. selfcheck collects each figure's error as a
 * "member: message" line and returns empty when there are none or no figures. It throws
 * InvalidOperationException if more than one figure uses the EKQ style, or more than one uses GKR.
 */
namespace teldarel.data
{
	using System;
	using System.Text;
	using System.Xml.Serialization;
	using System.Linq;
	using Evdavik.Aggr;

	public class RatingKennzahlen
	{
		public string hinweis;

		[XmlElement("Kennzahl")]
		public RatingKennzahl[] kennzahlen;

		public string titel;

		// gibt einen String für die Fehlerhaftigkeit oder eine Leere Zeichenkette bei Fehlerfreiheit aus
		public string selfcheck()
		{
			if (kennzahlen == null)
				return "";

			StringBuilder result = new StringBuilder();
			foreach (RatingKennzahl rk in kennzahlen)
			{
				string x = rk.selfcheck();
				if (!String.IsNullOrEmpty(x))
					result.AppendFormat("{0}: {1}\r\n", rk.member, x);
			}

			// Only more than one match throws; zero or one matching figure passes.
			if (kennzahlen.Where(x => x.RatingStyle == RatingStyle.EKQ).FirstAndOnly(out RatingKennzahl _) == SingleTestResult.Multiple)
				throw new InvalidOperationException("Mehr als eine Kennzahl mit Style EKQ");

			if (kennzahlen.Where(x => x.RatingStyle == RatingStyle.GKR).FirstAndOnly(out RatingKennzahl _) == SingleTestResult.Multiple)
				throw new InvalidOperationException("Mehr als eine Kennzahl mit Style GKR");

			return result.ToString();
		}

		public RatingKennzahlen Clone()
		{
			// A shallow copy: the figures array is shared with the original.
			return (RatingKennzahlen)MemberwiseClone();
		}
	}
}
