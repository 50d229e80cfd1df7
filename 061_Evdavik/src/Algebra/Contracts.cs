using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;
using Evdavik.Properties;

namespace Evdavik.Algebra
{
    /// <summary>Result codes of calculations; the order follows CalcException.messages.</summary>
    public enum CalcResult
    {
        cr_div0, cr_num, cr_ref, cr_var,
        cr_missingop_before, cr_missingop_after, cr_wrongoperand_before, cr_wrongoperand_after,
        cr_argument_count, cr_missing_arguments, cr_empty, cr_syntax, cr_braces, cr_sign,
        cr_optype, cr_mod0, cr_log, cr_sqrt, cr_int, cr_pow, cr_circular
    }

    /// <summary>Quote characters of quoted strings or names.</summary>
    public struct Quotes
    {
        public char opening;
        public char closing;
        public char escape;
    }

    /// <summary>Operands of an operator or function call.</summary>
    public class Parameters : List<Literal>
    {
        public override string ToString()
        {
            return "(" + string.Join(", ", this.Select(x => x?.ToString())) + ")";
        }
    }

    /// <summary>Description of a variable usable in formulas.</summary>
    public interface IVariableDefinition
    {
        string VariableName { get; }
        Type VariableType { get; }
        int VariableRank { get; }
        bool IsPredefined();
        bool IsConstant<T>(out T constantvalue);
        bool IsChangeless();
        string ToCodeName(LanguageFormatter language);
        IAttributed Attributes { get; }
    }

    /// <summary>A variable of formulas: its value per calculation context (custom), optionally indexed.</summary>
    public interface IVariable : IVariableDefinition
    {
        object this[object custom] { get; set; }
        object this[int[] indexes, object custom] { get; set; }
        int[] DimensionLength { get; }
        string ValueToString(object custom);
    }

    /// <summary>Variable that creates its own operators.</summary>
    public interface ICustomVariable
    {
        /// <returns>null for the default operator</returns>
        ExOperator CreateOperator(Type requested, int ParamCount);
    }

    /// <summary>Handler of the tokens starting with one character.</summary>
    public interface IParseStringOperation
    {
        char Sign { get; }
        bool SingleChar { get; }
        bool Parse(ExpressionTreeBuilder stl);
    }

    /// <summary>Read position in the formula text.</summary>
    public interface IItemCursor
    {
        bool MatchSequence(string sequence, StringComparison comparison);
        void Skip(int n);
        string ParseQuoted(Quotes q);
        bool FindItem();
        char NextCharacter();
        void Reset(string line);
        bool IsSeparator(char c);
        char Preview(int offset);
        string ParseItem(int length);
        string ParseAnyNonSeparator();
        string ParseAnyLetterOrDigit();
        string ParseAnyLetter();
        string ParseAnyDigit();
        int ScanAnyLetterOrDigit(int offset);
        int ScanAnyLetter(int offset);
        int ScanAnyDigit(int offset);
    }

    public interface IParserCreator
    {
        void CreateParser(CompileParam c);
        void CreateParser(CompileParam c, Vocabulary voc);
    }

    public interface ICompilation
    {
        Executable Compile<T>(string formula);
    }
}

namespace Evdavik.Algebra.VariableExOperators { }
namespace Evdavik.Algebra.Variables.Generator { }
namespace Evdavik.Algebra.Analysis { }
namespace Evdavik.Algebra.Annotations
{
    /// <summary>Marks a method that raises PropertyChanged (code-analysis hint only).</summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class NotifyPropertyChangedInvocatorAttribute : Attribute { }
}
namespace Evdavik.Compiler.Reflection { }
namespace Evdavik.Compiler.TypeInferences { }
namespace Evdavik.Properties.Templates { }
namespace Evdavik.Properties.Manipulation { }
namespace Evdavik.Properties.Structures { }
namespace Evdavik.Utils { }
namespace Evdavik.General { }
