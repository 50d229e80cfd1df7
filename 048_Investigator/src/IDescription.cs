/*
 * Declares the flag set that selects which kind of description to produce and the interface whose
 * implementers add text lines to a caller's list for that kind. It also declares the enum of
 * source kinds.
 */
using System;
using System.Collections.Generic;

namespace Investigator
{
    [Flags]
    public enum DescriptionType
    {
        /// <summary>
        /// ascii is zero, so OR-ing it in changes nothing, and its alias plain behaves the same
        /// way.
        /// </summary>
        ascii = 0, 
        
        html = 1,
        inner = 2,
        outer = 4,
        /// <summary>
        /// These combined members are sums of the single bits above: 6 = inner|outer, 5 =
        /// html|outer, 3 = html|inner.
        /// </summary>
        InnerOuter = 6,
        htmlouter = 5,
        htmlinner = 3,
        value = 16,
        // further flags the mills of 084/086 ask for
        plain = ascii, InnerFunction = inner, OuterFunction = outer, ValueType = value,
        Symbolic = 32, symbolic = Symbolic, Short = 64, Full = 128, Error = 256, math = 512, latex = 1024, Latex = latex,
        ExternExpression = 2048, result = 4096, regressor = 8192, DefinitionEquation = 16384, NoFormula = 32768,
        Format = 65536, Formula = 131072, assign = 262144, Name = 524288, Metadata = 1 << 20, North = 1 << 21, @short = Short
    }

    public interface IDescription
    {
        void Description(DescriptionType type, List<string> content);
    }



    /// <summary>
    /// This enum is not marked Flags, and its aliases share values: WorkflowInput is 1 and
    /// WorkflowOutput is 3, while PreviousCalculation follows Choice at 5.
    /// </summary>
    public enum ExpectedSource { Unknown, Input,Other, Output, Choice,
        // names the mills of 084 use: the workflow's own input/output, and further kinds
        WorkflowInput = Input, WorkflowOutput = Output, PreviousCalculation = Choice + 1, Dependent, Independent, Requirement, Result, System, AllLike }
}
