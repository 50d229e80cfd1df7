/*
 * Pairs a string value with a language ID; the implicit conversion lets a plain string be passed
 * where a value for Language.Any is expected.
 */
using System.Linq;
using System.Resources;
using Evdavik.Compiler;
using Evdavik.Utils;
using Evdavik.Algebra.Formatter;
using NumberStyles = System.Globalization.NumberStyles;
using Expression = Evdavik.Algebra.Parsing.Expression;

namespace Evdavik.Algebra
{
    public struct FnLangParam
    {
        public FnLangParam(IDType<Language> language, string value)
        {
            this.value = value;
            this.language = language;
        }

        public readonly IDType<Language> language;
        public readonly string value;

        public static implicit operator FnLangParam(string value)
        {
            return new FnLangParam(Language.Any, value);
        }
    }
}
