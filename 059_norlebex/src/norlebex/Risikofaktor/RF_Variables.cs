/*
 * Expression variables through which formulas read risk-factor values and the current period
 * during simulation. RFVariableArg wraps the dispensation passed as the custom argument.
 * RFVariable reads and writes one factor's value through its Index, either at the current period
 * or one period back. RFPeriod returns the current period number as a double. Display and code
 * names come from labels, from an optional format string or from the variable name.
 */
using Evdavik;
using Evdavik.Algebra;
using Evdavik.Algebra.Attributes;
using Evdavik.Compiler;
using Evdavik.Destiny;
using Evdavik.Properties;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    /// <summary>
    /// Custom argument passed to the variable indexers; disp must be set before any value is read.
    /// </summary>
    public class RFVariableArg
    {
        public IDispensation disp { get; set; }

        /// <summary>
        /// The offset is relative to the current period: offset -1 at period 5 reads period 4.
        /// </summary>
        public double this[int offset, Int<Dispenser> Index]
        {
            get { return disp[disp.Period + offset, Index]; }
            set { disp[disp.Period + offset, Index] = value; }
        }
        public double this[Int<Dispenser> Index]
        {
            get { return disp[Index]; }
            set { disp[Index] = value; }
        }
        public int Period => disp.Period;
    };

    [System.Diagnostics.DebuggerDisplay("RFVariable {m_variable}")]
    public class RFVariable : IVariable, IVariableDefinition
    {
        private readonly string m_id;
        private readonly string m_member;
        private readonly string m_variable;
        private readonly IAttributed m_attributes;

        public string RFID
        {
            get { return m_id; }
        }

        /// <summary>
        /// Starts as Invalid; it must be assigned before values are read or written.
        /// </summary>
        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;

        public RFVariable(ITSDef faktor, string member = null)
        {
            m_id = faktor.ID;
            m_member = member;
            m_attributes = new GenericAttributes();
            m_attributes.SetAttribute(AttributeRegister<Prop>.IDOf<string>("label"), faktor.label);

            if (member == null)
            {
                m_variable = m_id;
                return;
            }

            // A member is appended with "@", so id "Z" and member "kurz" give "Z@kurz".
            m_variable = m_id + "@" + member;
        }

        public string RFLabel
        {
            // Falls back to the id when there are no attributes or no label.
            get => m_attributes?.GetAttribute<string>(AttributeRegister<Prop>.IDOf<string>("label")) ?? m_id;
        }

        public string RFVarLabel
        {
            get
            {
                if (!string.IsNullOrEmpty(m_member))
                {
                    return RFLabel + "@" + m_member;
                }
                return RFLabel;
            }
        }

        public RFVariable(string id, string label, string member = null)
        {
            m_id = id;
            m_member = member;

            // A null label leaves m_attributes null, so RFLabel returns the id and ToCodeName
            // skips the label branch.
            if (label != null)
            {
                m_attributes = new GenericAttributes();
                // The stored label is the label alone, as with the other constructor.
                m_attributes.SetAttribute(AttributeRegister<Prop>.IDOf<string>("label"), label);
            }

            if (member == null)
            {
                m_variable = m_id;
                return;
            }

            m_variable = m_id + "@" + member;
        }
        #region IVariableDefinition Member

        public bool IsConstant<T>(out T constantvalue)
        {
            constantvalue = default(T);
            return false;
        }
        public bool IsChangeless()
        {
            return false;
        }

        public bool IsPredefined()
        {
            return true;
        }

        public string CodeFormatString { get; set; }

        public string ToCodeName(Evdavik.Algebra.Formatter.LanguageFormatter language)
        {
            // Under a non-invariant culture, a non-empty label is used as the code name. Otherwise
            // a set CodeFormatString is filled with {0} as the id and {1} as the member, or "X"
            // when there is none. Failing both, the variable name is returned.
            if(m_attributes != null && language.CultureInfo.LCID != System.Globalization.CultureInfo.InvariantCulture.LCID)
            {
                var label = m_attributes.GetAttribute<string>(AttributeRegister<Prop>.IDOf<string>("label"));
                if (!string.IsNullOrEmpty(label))
                {
                    return label;
                }
            }

            if (CodeFormatString != null)
            {
                return string.Format(CodeFormatString, m_id, m_member ?? "X");
            }
            return VariableName;
        }
        public IAttributed Attributes => m_attributes;

        #endregion

        #region IVariableValue Member

        public virtual string ValueToString(object custom)
        {
            return this[custom].ToString();
        }

        /// <summary>
        /// Only a single index is accepted. Index 0 reads the current value, and -1 reads the value
        /// of the previous period through RFVariableArg's offset indexer. Any other index throws
        /// NotSupportedException.
        /// </summary>
        public object this[int[] indexes, object custom]
        {
            get
            {
                if (indexes.Length != 1)
                    throw new System.NotSupportedException("more than one index");
                if (indexes[0] == 0)
                {
                    return this[custom];
                }
                if (indexes[0] > 0)
                {
                    throw new System.NotSupportedException("only negative index is supported");
                }
                if (indexes[0] < -1)
                {
                    throw new System.NotSupportedException("the only supported index is -1");
                }

                return ((RFVariableArg)custom)[indexes[0], Index];
            }
            // Assignments through this indexer have no effect.
            set
            {
            }
        }

        /// <summary>
        /// The custom argument must be an RFVariableArg. Writes cast the value to double.
        /// </summary>
        public virtual object this[object custom]
        {
            get
            {
                return ((RFVariableArg)custom)[Index];
            }
            set
            {
                ((RFVariableArg)custom)[Index] = (double)value;

            }
        }

        public int[] DimensionLength
        {
            get
            {
                return null;
            }
        }

        public string VariableName
        {
            get
            {
                return m_variable;
            }
        }

        public int VariableRank
        {
            get
            {
                return 0;
            }
        }

        public System.Type VariableType
        {
            get { return typeof(double); }
        }
        #endregion
    }

    [System.Diagnostics.DebuggerDisplay("RFPeriodVariable")]
    public class RFPeriod : IVariable, IVariableDefinition
    {
        public RFPeriod()
        {
        }

        #region IVariableDefinition Member

        public bool IsConstant<T>(out T constantvalue)
        {
            constantvalue = default(T);
            return false;
        }
        public bool IsChangeless()
        {
            return true;
        }

        public bool IsPredefined()
        {
            return true;
        }

        public string CodeFormatString { get; set; }

        public string ToCodeName(Evdavik.Algebra.Formatter.LanguageFormatter language)
        {
            // The code formatter always gets "__t_", whatever CodeFormatString holds.
            if (language is Evdavik.Algebra.Formatter.CodeFormatter)
            {
                return "__t_";
            }

            if (CodeFormatString != null)
            {
                return string.Format(CodeFormatString, VariableName);
            }
            return VariableName;
        }
        public IAttributed Attributes => null;

        #endregion IVariableDefinition Member

        #region IVariableValue Member

        public virtual string ValueToString(object custom)
        {
            return this[custom].ToString();
        }

        public object this[int[] indexes, object custom]
        {
            get
            {
                return (double)((RFVariableArg)custom).Period;
            }
            set
            {
            }
        }

        public virtual object this[object custom]
        {
            get
            {
                return (double)((RFVariableArg)custom).Period;
            }
            // The period can only be read; assigning to it throws.
            set
            {
                throw new System.NotSupportedException();
            }
        }

        public int[] DimensionLength
        {
            get
            {
                return null;
            }
        }

        public string VariableName
        {
            get
            {
                return "@t";
            }
        }

        public int VariableRank
        {
            get
            {
                return 0;
            }
        }

        public System.Type VariableType
        {
            get { return typeof(double); }
        }
        #endregion IVariableValue Member
    }
}
