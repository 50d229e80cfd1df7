/*
 * Exposes one member of a held object as a scalar variable. Name and type come from the
 * ValueMember, and reads and writes go through it against the stored object. Indexed access and
 * dimension lengths throw NotSupportedException, and IsConstant always answers false.
 */
using System;
using System.Diagnostics;
using System.Linq.Expressions;

namespace Evdavik.Algebra.Variables
{
    [DebuggerDisplay("ObjectValue {VariableName} {VariableType} {VariableRank}")]
    public class ObjectValue : IVariable, IVariableDefinition
    {
        protected readonly object m_object;
        protected readonly ValueMember m_var;

        public ObjectValue(ValueMember m,object o)
        {
            m_var = m;
            m_object = o;
        }

        public bool IsPredefined() => true;

        public bool IsConstant<T>(out T constantvalue) {
            constantvalue = default(T);
            return false;
        }

        public bool IsChangeless() => false;

        public string ToCodeName(Formatter.LanguageFormatter language) => VariableName;

        public Compiler.IAttributed Attributes => null;

        public string ValueToString(object custom)
        {
            // A null member value prints as an empty string.
            return this[custom]?.ToString() ?? string.Empty;
        }

        public object this[int[] indexes, object custom]
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }
        public int[] DimensionLength => throw new NotSupportedException();

        public string VariableName => m_var.name;

        /// <summary>
        /// Rank 0 marks it as a scalar, matching the unsupported indexed access.
        /// </summary>
        public int VariableRank => 0;

        public Type VariableType => m_var.type;

        public object this[object custom]
        {
            // custom is ignored. Each read goes through the member, so a method member is invoked
            // on every read.
            get { return m_var.GetValue(m_object); }
            set { m_var.SetValue(m_object, value); }
        }
    }
}
