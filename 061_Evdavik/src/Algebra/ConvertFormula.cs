using System;
using System.Linq;
using System.Globalization;

using Evdavik.Compiler;
using Evdavik.Algebra.Formatter;


namespace Evdavik.Algebra
{
    /// <summary>
    /// Holds the translated text together with the executable that produced it, so error details
    /// stay available.
    /// </summary>
    public struct ConversionResult
    {
        public readonly string ConvertedString;
        public readonly Executable Executable;
              

        public ConversionResult(string convertedString, Executable executable)
        {
            this.ConvertedString = convertedString;
            this.Executable = executable;            
        }

        /// <summary>
        /// Without an executable, a result counts as failed only when text is present; Empty
        /// therefore reports no errors.
        /// </summary>
        public bool HasErrors { get { return (this.Executable?.HasErrors() ?? this.ConvertedString != null); } }
        public string ErrorText { get { return this.Executable != null ? string.Join(", ", this.Executable.GetErrorsSimple()) : "Error"; }  }


        public static ConversionResult Empty = new ConversionResult(null, null);
    }

    /// <summary>
    /// Translate expression U(t) + A(t) to programming language format U[t]+A[t]
    /// or translate expression U[t]+A[t] in the current culture to the invariant culture and return the result.
    /// </summary>
    public class SimpleCompilation : ICompilation
    {
        protected readonly ExpressionParser ep;

        public SimpleCompilation(Vocabulary voc)
        {
            if (voc == null)
                throw new ArgumentNullException();
            // Pre-computation stays off so constant sub-expressions remain in the translated text.
            this.ep = new ExpressionParser(voc) { GeneralPreCompute = false };
        }
        public SimpleCompilation(ExpressionParser ep)
        {
            this.ep = ep ?? throw new ArgumentNullException();
        }

        public virtual Executable Compile<T>(string formula)
        {
            return CreateExecutable<T>(formula);
        }

        Executable CreateExecutable<T>(string formula)
        {
            // The expected result type is passed to the parser so it can add conversions to T.
            var translated = ep.Run(formula, null, out var error, typeof(T));
            var result = new Executable();

            if (string.IsNullOrEmpty(error) == false)
                result.AddError(0, 0, error);
            else
            {
                result.AddOperations(translated, 1, string.Empty);
                // The result operator is appended last so the value left on the stack is taken as
                // T.
                result.AddOperation( new Variables.ResultExOperator(typeof(T)), 1,string.Empty);               
            }
            return result;
        }

        public string StringFromExetuable(Executable exe, LanguageFormatter formatter)
        {
            return exe?.ToCSharpString(new CodeGeneratorArguments(formatter));
        }



        /// <summary>
        /// Useful for creating updated formulas from older ones that have different culture rules. Expression U(t) + A(t) becomes U[t]+A[t].
        /// </summary>
        public ConversionResult FormulaCultureTranslation<T>(string formula, DisplayFormatter formatter)
        {
            // The shared parser's setting is changed for this call only and restored afterwards.
            var preCompute = this.ep.GeneralPreCompute;
            this.ep.GeneralPreCompute = false;
            try
            {
                // The formatter needs the parser's constants to write them back as names.
                formatter.ParserConstants = this.ep.vocabulary.parserconstants;
                return FormulaTranslation<T>(formula, formatter);
            }
            finally
            {
                this.ep.GeneralPreCompute = preCompute;
            }
        }

        /// <summary>
        /// Useful for creating updated formulas from older ones that have different culture rules. Expression U(t) + A(t) becomes U[t]+A[t].
        /// </summary>
        public ConversionResult FormulaCultureTranslation<T>(string formula, CultureInfo toCulture)
        {
            return FormulaTranslation<T>(formula, new MetaLanguageFormatter(toCulture)
                { ParserConstants = this.ep.vocabulary.parserconstants });
        }

        /// <summary>
        /// Converts the expression to C#, where all culture operators are substituted by C# arrays and functions.
        /// "U(1,2)+A(1)" becomes "U[1,2]+A[1]". This feature enables run-time execution.
        /// </summary>
        public ConversionResult FormulaToCSharp<T>(string formula)
        {            
            return FormulaTranslation<T>(formula, new CSharpFormatter());
        }

        ConversionResult FormulaTranslation<T>(string formula, LanguageFormatter formatter)
        {            
            // Empty input gives ConversionResult.Empty, whose HasErrors is false.
            if (string.IsNullOrEmpty(formula))
                return ConversionResult.Empty;

            var exe = Compile<T>(formula);
            // On errors the text is null but the executable is kept so ErrorText can list the
            // errors.
            if (exe != null && !exe.HasErrors())            
                return new ConversionResult(this.StringFromExetuable(exe, formatter), exe);            
            else
                return new ConversionResult(null, exe);
        }
    }

}
