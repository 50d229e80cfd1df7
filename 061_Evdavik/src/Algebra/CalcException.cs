/*
 * Carries a calculator result code and an optional function name, and renders them as a short
 * error token such as #DIV/0, with the function name in parentheses.
 */
using System;

namespace Evdavik.Algebra
{
    public class CalcException : Exception
    {
        public readonly CalcResult code;
        public readonly string function;

        public CalcException(CalcResult c, string f)
        {
            code = c;
            function = f;
        }

        public CalcException(CalcResult c)
        {
            code = c;
            function = String.Empty;
        }


        /// <summary>
        /// Indexed by the numeric value of the result code, so the order of the entries must follow
        /// the CalcResult values.
        /// </summary>
        protected static string[] messages = new string[21]
        {
            "#DIV/0",
            "#NUM",
            "#REF",
            "#VAR",
            "#OP",
            "#OP",
            "#OP",
            "#OP",
            "#ARG",
            "#ARG",
            "#EMPTY",
            "#ERR",
            "#()",
            "#+-",
            "#TYPE",
            "#MOD/0",
            "#LOG",
            "#SQRT",
            "#INT",
            "#POW",
            "#CIRC"
        };

        public override string Message
        {
            get
            {
                // Example: a code with value 0 and function "log" gives "#DIV/0(log)"; with no
                // function it gives just "#DIV/0".
                string s = messages[(int)code];
                if (function != String.Empty)
                    s = String.Format("{0}({1})", s, function);
                return s;
            }
        }
    };
}
