/*
 * Declares a two-way conversion of formula text between the current and the invariant form, each
 * returning a ConversionResult, plus the current NumberFormatInfo and the read-only list of
 * variables.
 */
using System.Collections.Generic;
using System.Globalization;
// using DiffFormula = Evdavik.Algebra.Diff.Formel;  (unused)
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Services;
// using Evdavik.Windows.LocalizedForms;
using Evdavik;

namespace Evdavik.TimeSeries
{
    public interface IFormulaTranslator
    {
        ConversionResult CurrentToInvariant(string formula);
        ConversionResult InvariantToCurrent(string formula);

        NumberFormatInfo CurrentNumberFormat { get; }
        IReadOnlyList<IVariable> Vars { get; }
    }
}
