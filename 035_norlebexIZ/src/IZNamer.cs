/*
 * Supplies labels, number styles and formats for the fixed set of internal-rate result positions
 * from a static table. A name outside the table gets a null label and a null formatter.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Formatting;
using Evdavik.Framework.Simulation;
using teldarel.common;

namespace norlebex.IZ
{
	/// <summary>Labels of the result positions of the internal-rate evaluation (null for other positions).</summary>
	public class IZNamer : IResultPositionLabel
	{
		static readonly Dictionary<string, string> s_labels = new Dictionary<string, string>
		{
			{ "InternerZins", "Interner Zins" }, { "BaldwinZins", "Baldwin-Zins" }, { "Barwert", "Barwert" },
			{ "DCFYear", "DCF des Jahres" }, { "IZ1", "Interner Zins nicht definiert (kein Vorzeichenwechsel)" },
			{ "IZ2", "Interner Zins nicht eindeutig (mehrere Vorzeichenwechsel)" },
		};

		/// <summary>
		/// The two rates and the two undefined-rate entries IZ1 and IZ2 count as rates; Barwert and
		/// DCFYear do not.
		/// </summary>
		static bool IsRate(string name) => name == "InternerZins" || name == "BaldwinZins" || name == "IZ1" || name == "IZ2";

		/// <summary>
		/// The null check is needed because Dictionary.TryGetValue throws on a null key.
		/// </summary>
		public string PositionLabel(string name, FormatGrading grading) => name != null && s_labels.TryGetValue(name, out string l) ? l : null;

		/// <summary>
		/// This does not consult the table, so an unknown name gets the currency style.
		/// </summary>
		public numberstyle PositionStyle(string name) => IsRate(name) ? numberstyle.percent : numberstyle.currency;

		public INumberFormat<double> PositionFormatter(string name, FormatGrading grading)
		{
			// An unknown name gets no formatter even though PositionStyle gives it one.
			if (PositionLabel(name, grading) == null) return null;
			return IsRate(name) ? currency.percentonedigit : currency.N;
		}

		public IEnumerable<IDisplayPosition> SuggestedStructure() => Enumerable.Empty<IDisplayPosition>();
	}
}
