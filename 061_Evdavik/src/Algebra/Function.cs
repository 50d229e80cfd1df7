/*
 * Models a named calculator function or operator as a set of Arity overloads plus a precedence and
 * style flags. Initialize derives the overall accepted argument range from the overloads, and
 * OverloadCheck uses that range as a quick reject before handing each count-compatible overload to
 * OverloadResolver. The resolver pushes the operators for a successful match onto the OpStack and
 * calls back into CreateExOperator to pick the operator kind. Names compare case-insensitively,
 * and when one name is a prefix of another the longer one is ordered first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Evdavik.Algebra.Variables;

namespace Evdavik.Algebra
{
    public class Function : IComparable, System.Collections.IComparer
    {
        #region Constructors

        /// <summary>
        /// Bit flags combined with |; the bool properties below each test, set or clear a single
        /// bit.
        /// </summary>
        [Flags]
        public enum FunctionStyle
        {
            None = 0,
            infix = 1,
            noprecompute = 2,
            isconst = 4,
            readonlysource = 8
        }

        private readonly string m_name;
        private int m_precedence;
        private int m_minopcount;
        private int m_maxopcount;
        private Arity[] m_overloads;
        protected FunctionStyle m_flag;
        private string m_description;
        private FnLangParam[] m_param;

        public FnLangParam[] LangParam
        {
            get
            {
                return m_param;
            }
        }


        public Function() { }

        public Function(string name, int precedence, Arity f, FunctionStyle flags, params FnLangParam[] param)
        {
            m_name = name;
            m_precedence = precedence;
            Initialize(new[] { f });
            m_flag = flags;
            m_param = param;
        }

        public Function(string name, int precedence, MethodInfo f, FunctionStyle flags, params FnLangParam[] param)
            : this(name, precedence, new Arity(f), flags, param)
        {
        }

        public Function(string name, int precedence, Arity[] f, FunctionStyle flags, params FnLangParam[] param)
        {
            m_name = name;
            m_precedence = precedence;
            Initialize(f);
            m_flag = flags;
            m_param = param;
        }

        public Function(string name, int precedence, MethodInfo[] f, FunctionStyle flags, params FnLangParam[] param)
            : this(name, precedence, f.Select(x => new Arity(x)).ToArray(), flags, param)
        {
        }


        public Function(string name, int precendence, MethodInfo[] f, FunctionStyle flags, Arity.ExpressionCreator ec, params FnLangParam[] param)
            : this(name, precendence, f.Select(x => new Arity(x, ec)).ToArray(), flags, param)
        {
        }
        #endregion


        public Arity[] Overloads
        {
            get { return m_overloads; }
        }

        /// <summary>
        /// Compares up to the shorter name's length, ignoring case; on a tie the longer name sorts
        /// first, e.g. "sinh" before "sin".
        /// </summary>
        int IComparable.CompareTo(object obj)
        {
            var value = string.Compare(m_name, 0, ((Function)obj).m_name, 0, Math.Min(m_name.Length, ((Function)obj).m_name.Length), true);
            if (value == 0)
            {
                return ((Function)obj).m_name.Length - m_name.Length;
            }
            else
            {
                return value;
            }
        }

        /// <summary>
        /// Same ordering as CompareTo for two arbitrary functions: common prefix ignoring case,
        /// then longer names first.
        /// </summary>
        int System.Collections.IComparer.Compare(object obj1, object obj2)
        {
            var value = string.Compare(((Function)obj1).m_name, 0, ((Function)obj2).m_name, 0, Math.Min(((Function)obj1).m_name.Length,
                                                                ((Function)obj2).m_name.Length), true);
            if (value == 0)
            {
                return ((Function)obj2).m_name.Length - ((Function)obj1).m_name.Length;
            }
            else
            {
                return value;
            }
        }

        /// <summary>
        /// Appends one overload by copying into a new array one element longer, then reruns
        /// Initialize so the count range includes it.
        /// </summary>
        public void AddFunction(MethodInfo f)
        {
            var nv = new Arity[m_overloads.Length + 1];
            Array.Copy(m_overloads, nv, m_overloads.Length);
            nv[m_overloads.Length] = new Arity(f);
            Initialize(nv);
        }

        /// <summary>
        /// Takes the smallest minimum and the largest maximum over all overloads, e.g. ranges 1..2
        /// and 2..257 give 1..257; an empty array leaves Int32.MaxValue..0, which rejects every
        /// count.
        /// </summary>
        public bool Initialize(Arity[] f)
        {
            m_overloads = f;
            m_minopcount = Int32.MaxValue;
            m_maxopcount = 0;
            for (int i = 0; i < f.Length; i++)
            {
                var x = f[i];
                m_minopcount = Math.Min(m_minopcount, x.VariableMinOpCount);
                m_maxopcount = Math.Max(m_maxopcount, x.VariableMaxOpCount);
            }
            return true;
        }

        public string Name { get { return m_name; } }

        public int Precedence { get { return m_precedence; } }

        public int MinOpCount
        {
            get { return m_minopcount; }
            protected set { m_minopcount = value; }
        }

        public int MaxOpCount
        {
            get { return m_maxopcount; }

            protected set { m_maxopcount = value; }
        }

        public bool infix
        {
            get { return (m_flag & FunctionStyle.infix) != FunctionStyle.None; }
            set
            {
                if (value)
                {
                    m_flag |= FunctionStyle.infix;
                }
                else
                {
                    m_flag &= ~FunctionStyle.infix;
                }
            }
        }

        public bool noprecompute
        {
            get { return (m_flag & FunctionStyle.noprecompute) != FunctionStyle.None; }
            set
            {
                if (value)
                {
                    m_flag |= FunctionStyle.noprecompute;
                }
                else
                {
                    m_flag &= ~FunctionStyle.noprecompute;
                }
            }
        }

        public bool isconst
        {
            get { return (m_flag & FunctionStyle.isconst) != FunctionStyle.None; }
            set
            {
                if (value)
                {
                    m_flag |= FunctionStyle.isconst;
                }
                else
                {
                    m_flag &= ~FunctionStyle.isconst;
                }
            }
        }
        public string Description
        {
            get { return m_description; }
            set { m_description = value; }
        }

        /// <summary>
        /// Builds one "name(types)" string per overload for the type error message, e.g.
        /// "max(Double; ...)".
        /// </summary>
        public string[] Prototypes()
        {
            var a = new string[m_overloads.Length];
            for (int i = 0; i < m_overloads.Length; i++)
                a[i] = String.Format("{0}({1})", m_name, m_overloads[i].ParameterTypeNames());

            return a;
        }

        /// <summary>
        /// Outcome of checking one overload: success, unusable arguments, or a return type that
        /// cannot serve the requested type.
        /// </summary>
        protected internal enum tcresult
        {
            ok,
            wrongparameter,
            wrongresult
        }


        /// <summary>
        /// Tries the overloads in array order and stops at the first whose count fits and whose
        /// arguments and result type check out. Precomputation is requested only when the caller
        /// allows it and the function is not marked noprecompute.
        /// </summary>
        public virtual bool OverloadCheck(Type resulttype, Parameters param, bool precompute, OpStack operations)
        {
            if (param.Count < MinOpCount || param.Count > MaxOpCount)
                throw new CalcException(CalcResult.cr_argument_count);

            bool WrongParameter = true;

            for (int i = 0; i < m_overloads.Length; i++)
            {
                if (m_overloads[i].MatchParameterCount(param.Count))
                {
                    var r = OverloadResolver.Instance.ParameterCheck(this, resulttype, param, m_overloads[i], precompute && !noprecompute, operations);
                    if (r == tcresult.ok) return true;

                    // If any candidate failed only on its result type, the method ends by
                    // returning false instead of throwing, leaving that outcome to the caller.
                    if (r == tcresult.wrongresult)
                        WrongParameter = false;
                }
            }
            // Reached when no candidate fits the count or every candidate failed on its arguments;
            // the message names the function, the given parameters and all prototypes.
            if (WrongParameter)
            {
                var errormessage = String.Format("{2}{0} cannot be converted to {1}", param.ToString(), String.Join(" or ", Prototypes()), Name);
                throw new CalcException(CalcResult.cr_optype, errormessage);
            }

            return false;
        }

        /// <summary>
        /// Chooses the operator for a resolved overload: a params array filled from separate
        /// arguments, a call with fewer arguments than the maximum so that optional defaults apply,
        /// or the cached default operator. A params method whose array was passed as one array
        /// falls through to the default operator.
        /// </summary>
        public virtual ExOperator CreateExOperator(Arity f, Type resulttype, int paramcount, bool AllowParamArray)
        {
            if (AllowParamArray && f.VariableParamCount)
                return new FuncExParamArrayOperator(f, paramcount);
            else if (paramcount < f.VariableMaxOpCount && !f.VariableParamCount)
                return new FuncExOptionalParamOperator(f, paramcount);

            return f.DefaultOperator();
        }

        public override string ToString()
        {
            return m_name;
        }

        /// <summary>
        /// Same test as Arity.VariableParamArray: a one-dimensional array parameter marked with
        /// ParamArrayAttribute.
        /// </summary>
        internal static bool VariableParamArray(ParameterInfo pi)
        {
            return pi.ParameterType.IsArray &&
                   pi.ParameterType.GetArrayRank() == 1 &&
                   pi.GetCustomAttributes(typeof(ParamArrayAttribute), false).Length > 0;
        }
    }
}
