/*
 * An XML-serialised definition of one rated figure: its thresholds, optional best and worst
 * bounds, colour limits, slope and trend limits, weights and measures. Its direction comes from
 * the first two thresholds. That direction picks one of four rating functions and decides which
 * set of checks selfcheck applies. Clone copies the arrays so that Scale, which changes values in
 * place, can run on the copy.
 */
namespace teldarel.data
{
	using Evdavik.Aggr;
	using Evdavik.Formatting;
	using System;
	using System.Diagnostics;
	using System.Linq;
	using System.Xml.Serialization;

	[DebuggerDisplay("RatingKennzahl {member}")]
	public class RatingKennzahl
	{
		[XmlElement("massnahme")]
		public string[] massnahmen { get; set; }

		public string member { get; set; }

		public double redyellow { get; set; }

		[XmlElement("slope")]
		public double[] slope { get; set; }

		public double steepdown { get; set; }
		public double steepup { get; set; }

		// die Gewichtung
		// bei 0 ist das Gewicht immer 1
		public int Weight { get; set; }

		// das Gewicht für die beste Bewertung
		public int Weight1 { get; set; }

		// das Gewicht für die schlechteste Bewertung
		public int Weight5 { get; set; }

		[XmlElement("wert")]
		public double[] werte { get; set; }

		public bool IsCurrency
		{
			get { return CulturePositionLabel.MemberFormat(member) == numberstyle.currency; }
		}

		public double yellowgreen { get; set; }

		public double? bestcase { get; set; }
		public double? worstcase { get; set; }

		public RatingKennzahl Clone()
		{
			// MemberwiseClone would share the arrays, so they are copied; scaling the clone then
			// leaves this instance unchanged.
			RatingKennzahl result = (RatingKennzahl)MemberwiseClone();
			if (werte != null)
				result.werte = werte.ToArray();
			if (slope != null)
				result.slope = slope.ToArray();
			if (massnahmen != null)
				result.massnahmen = massnahmen.ToArray();
			return result;
		}

		/// <summary>
		/// Changes this instance in place and returns it; the weights are not touched. Example:
		/// factor 1000 turns threshold 0.5 into 500. A negative factor reverses aufsteigend.
		/// </summary>
		public RatingKennzahl Scale(double factor)
		{
			redyellow *= factor;
			yellowgreen *= factor;
			if (slope != null)
				for (int i = 0; i < slope.Length; i++)
					slope[i] *= factor;
			steepdown *= factor;
			steepup *= factor;
			if (werte != null)
				for (int i = 0; i < werte.Length; i++)
					werte[i] *= factor;
			if (bestcase != null)
				bestcase *= factor;
			if (worstcase != null)
				worstcase *= factor;

			return this;
		}

		public RatingFunction CreateRatingFunction(bool smooth)
		{
			// Reading aufsteigend throws when there are fewer than two thresholds.
			if (aufsteigend)
			{
				if (smooth)
					return new RatingAufsteigendSmooth(this);
				else
					return new RatingAufsteigend(this);
			}
			else
			{
				if (smooth)
					return new RatingAbsteigendSmooth(this);
				else
					return new RatingAbsteigend(this);
			}
		}

		// gibt einen String für die Fehlerhaftigkeit oder eine Leere Zeichenkette bei Fehlerfreiheit aus
		public string selfcheck()
		{
			if (werte == null)
				return "keine Werte";

			if (werte.Length < 2)
				return "zu wenig Werte";

			double mySign = 0.0;
			// Every step must have the same non-zero sign. Thresholds 1,2,3 pass, 1,1 gives
			// "gleiche Werte", and 1,3,2 gives "ungeordnete Werte".
			for (int i = 1; i < werte.Length; i++)
			{
				double myCurrentSign = Math.Sign(werte[i] - werte[i - 1]);
				if (myCurrentSign == 0.0)
					return "gleiche Werte";
				if (i == 1)
					mySign = myCurrentSign;
				else if (mySign != myCurrentSign)
					return "ungeordnete Werte";
			}

			// The bounds must lie beyond the outermost thresholds in the figure's direction. The
			// colour limits and trend limits must have the matching sign order.
			if (!aufsteigend)
			{
				if (bestcase != null)
					if (bestcase.Value < werte[0])
						return "bestcase nicht absteigend";
				if (worstcase != null)
					if (werte.Last() < worstcase.Value)
						return "worstcase nicht absteigend";

				if (redyellow > yellowgreen)
					return "rot > grün, bei absteigenden Werten";
				if (steepup < 0.0)
					return "steepup < 0, bei absteigenden Werten";
				if (steepdown > 0.0)
					return "steepdown > 0, bei absteigenden Werten";
			}
			else
			{
				if (bestcase != null)
					if (bestcase.Value > werte[0])
						return "bestcase nicht aufsteigend";
				if (worstcase != null)
					if (werte.Last() > worstcase.Value)
						return "worstcase nicht aufsteigend";

				if (redyellow < yellowgreen)
					return "rot < grün, bei aufsteigenden Werten";
				if (steepup > 0.0)
					return "steepup > 0, bei aufsteigenden Werten";
				if (steepdown < 0.0)
					return "steepdown < 0, bei aufsteigenden Werten";
			}
			// The two trend limits must differ but have equal magnitude: 0.1 and -0.1 pass, 0.1
			// and -0.2 fail.
			if (Math.Abs(steepup - steepdown) < 1e-8)
				return "steepup = steepdown";

			if (Math.Abs(Math.Abs(steepup) - Math.Abs(steepdown)) > 1e-8)
				return "steepup <> -steepdown, Keine Änderung ergibt keinen Waagerechten Pfeil";

			return string.Empty;
		}

		[XmlIgnore]
		public bool aufsteigend
		{
			// Uses the raw thresholds, not the padded ones, and throws when there are fewer than
			// two.
			get { return (werte[1] - werte[0]) > 0.0; }
		}

		public bool FixedWeight1
		{
			// True when Weight is 0, which makes every Result weight 1, or when all three weights
			// are 1. In either case generated code declares no w_ variable.
			get { return (Weight == 0) || ((Weight1 == 1) && (Weight == 1) && (Weight5 == 1)); }
		}

		public RatingStyle RatingStyle { get; set; }

		public string DeltaPosition { get; set; }
	}
}
