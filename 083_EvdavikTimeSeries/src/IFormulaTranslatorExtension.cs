/*
 * Builds a formula Vocabulary that exposes each variable as a function. The number format is
 * invariant unless locale is set.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Algebra;
using System.Globalization;
using Evdavik.Algebra.Variables;
using Evdavik.Basics;

namespace Evdavik.TimeSeries
{
    /// <summary>
    /// Represents what to translate 
    /// </summary>
    public static class IFormulaTranslatorExtension
    {
        public static Vocabulary CreateVocabulary(this IEnumerable<IVariable> variables, bool locale = false,
            IEnumerable<string> alternativeNames = null)
        {
            var voc = new Vocabulary
            {
                NumberFormatInfo = locale ? NumberFormatInfo.CurrentInfo : NumberFormatInfo.InvariantInfo
            };
            if (alternativeNames == null)
                voc.AddFunctions(variables.Select(v => CreateFunction(v, false, v.VariableName)));
            else
                voc.AddFunctions(variables.Zip(alternativeNames, (variable, alternative) => CreateFunction(variable, false, alternative)));
            return voc;
        }

        /// <summary>
        /// Both callers pass isconst as false. The alternative name is used only for rank-0
        /// variables; array and matrix functions are built from the variable alone. Any rank above
        /// 2 yields null.
        /// </summary>
        private static Function CreateFunction(IVariable v, bool isconst, string alternativeName)
        {
            if (isconst)
                return new VariableFunction(alternativeName, v,
                    Function.FunctionStyle.isconst, 0);
            switch (v.VariableRank)
            {
                case 0:
                    return new VariableFunction(alternativeName, v, Function.FunctionStyle.noprecompute, 1);
                case 1:
                    return new ArrayVariableFunction(v, Function.FunctionStyle.noprecompute);
                case 2:
                    return new MatrixVariableFunction(v, Function.FunctionStyle.noprecompute);
                default:
                    return null;
            }
        }

    }

}
