/*
 * Holds a variable's name and gives IVariable defaults for scalar variables. Indexed access and
 * DimensionLength throw NotSupportedException, and the variable reports itself as not predefined,
 * not changeless and not constant. Subclasses supply the rank, the type and the value indexer for
 * a calculation context. The name serves as the code name and the string form.
 */
using System;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables
{
    /// <summary>
    /// Base of named scalar variables; indexed access is not supported.
    /// </summary>
    public abstract class Variable : IVariable, IVariableDefinition
    {
        protected readonly string m_name;

        protected Variable(string name)
        {
            m_name = name;
        }

        public virtual string VariableName => m_name;
        public abstract int VariableRank { get; }
        public abstract Type VariableType { get; }
        public abstract object this[object custom] { get; set; }

        public virtual object this[int[] indexes, object custom]
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }

        public virtual int[] DimensionLength => throw new NotSupportedException();

        public virtual bool IsPredefined() => false;
        public virtual bool IsChangeless() => false;

        public virtual bool IsConstant<T>(out T constantvalue)
        {
            constantvalue = default(T);
            return false;
        }

        public virtual string ToCodeName(LanguageFormatter language) => VariableName;
        public virtual IAttributed Attributes => null;
        /// <summary>
        /// Reads through the subclass's indexer for the given context; a null value gives null
        /// rather than an exception.
        /// </summary>
        public virtual string ValueToString(object custom) => this[custom]?.ToString();
        public override string ToString() => VariableName;
    }
}
