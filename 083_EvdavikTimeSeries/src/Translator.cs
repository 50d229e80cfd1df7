using System.Collections.Generic;
using System.Globalization;
using Evdavik.Algebra;

namespace Evdavik.TimeSeries
{
	/// <summary>The two vocabularies of a formula translator: with the shown (current culture) names and with the invariant names.</summary>
	public class TranslatorVoc
	{
		public TranslatorVoc(Vocabulary current, Vocabulary invariant)
		{
			Current = current;
			Invariant = invariant;
		}

		public Vocabulary Current { get; }
		public Vocabulary Invariant { get; }
	}

	/// <summary>
	/// Translates formulas over a set of variables: as typed by the user (current culture and
	/// labels) to the stored invariant form, back, and from the invariant form to an executable.
	/// </summary>
	public class Translator<T> : IFormulaTranslator
	{
		public IReadOnlyList<IVariable> Vars { get; set; }
		public TranslatorVoc Voc { get; set; }

		public NumberFormatInfo CurrentNumberFormat => Voc.Current.NumberFormatInfo;

		public Executable InvariantToExecutable(string formula) => new SimpleCompilation(Voc.Invariant).Compile<T>(formula);

		public ConversionResult CurrentToInvariant(string formula) => new SimpleCompilation(Voc.Current).FormulaCultureTranslation<T>(formula, CultureInfo.InvariantCulture);

		public ConversionResult InvariantToCurrent(string formula) => new SimpleCompilation(Voc.Invariant).FormulaCultureTranslation<T>(formula, CultureInfo.CurrentCulture);
	}
}
