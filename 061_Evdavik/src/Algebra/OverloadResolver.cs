/*
 * Matches a function call's arguments against one overload and emits the resulting operator
 * sequence onto an OpStack. Type compatibility follows a widening table indexed by TypeCode. The
 * static constructor builds this table once and creates the shared Instance used by
 * Function.OverloadCheck. ParameterCheck type-checks each argument through InternalParameterCheck,
 * falling back to whole-array or flattened two-dimensional arguments. It then pushes the function
 * operator and, when needed, a result conversion, and folds the sequence into one constant when
 * every argument is constant.
 */
using System;
using System.Collections.Generic;
using Evdavik.Algebra.Variables;

namespace Evdavik.Algebra
{
    public class OverloadResolver
    {
        private static TypeCode[] ConversionTypes;
        private static int[] NarrowingIndex;

        public static OverloadResolver Instance;

        /// <summary>
        /// Widening levels by TypeCode: a result of one type may be used where a type of equal or
        /// higher level is requested (bool &lt; integers &lt; float &lt; double &lt; decimal &lt; object);
        /// -1 means no implicit conversion.
        /// </summary>
        static OverloadResolver()
        {
            // Sized to cover TypeCode values up to String; unlisted codes such as String and
            // DateTime keep -1.
            NarrowingIndex = new int[19];
            for (int i = 0; i < NarrowingIndex.Length; i++) NarrowingIndex[i] = -1;
            NarrowingIndex[(int)TypeCode.Object] = 100;
            NarrowingIndex[(int)TypeCode.Boolean] = 0;
            NarrowingIndex[(int)TypeCode.SByte] = NarrowingIndex[(int)TypeCode.Byte] = 1;
            NarrowingIndex[(int)TypeCode.Int16] = NarrowingIndex[(int)TypeCode.UInt16] = 2;
            NarrowingIndex[(int)TypeCode.Int32] = NarrowingIndex[(int)TypeCode.UInt32] = 3;
            NarrowingIndex[(int)TypeCode.Int64] = NarrowingIndex[(int)TypeCode.UInt64] = 4;
            NarrowingIndex[(int)TypeCode.Single] = 5;
            NarrowingIndex[(int)TypeCode.Double] = 6;
            NarrowingIndex[(int)TypeCode.Decimal] = 7;
            Instance = new OverloadResolver();
        }

        /// <summary>
        /// Returns wrongresult before touching the stack when the overload's return type cannot
        /// serve the requested type; on an argument failure the stack is shrunk back to its height
        /// on entry.
        /// </summary>
        internal Function.tcresult ParameterCheck(Function efn, Type resulttype, Parameters param, Arity f, bool precompute, OpStack operations)
        {
            if (BasicConversionChecking(resulttype, f.ReturnType) == false)
                return Function.tcresult.wrongresult;

            int index = operations.Count;
            int p = InternalParameterCheck(param, f, precompute, operations);

            if (p == 0)
            {
                operations.ShrinkTo(index);
                return Function.tcresult.wrongparameter;
            }
            // Decodes InternalParameterCheck's result: the sign says whether a params array is
            // built from separate arguments, and the magnitude minus 1 counts the constant
            // arguments; e.g. -3 means an array was passed directly and 2 arguments were constant.
            bool f_AllowParamArray = p > 0;
            int constparam = Math.Abs(p) - 1;

            operations.Push(efn.CreateExOperator(f, resulttype, param.Count, f_AllowParamArray));

            // The operator yields the overload's own return type, so a different requested type,
            // e.g. double for an int overload, gets an explicit conversion.
            if (f.ReturnType != resulttype)
            {
                operations.Push(new TypeConversionOperator(f, resulttype));
            }

            // Folds only when every argument is constant, e.g. 2+3 with both operands literal.
            if (precompute && constparam == param.Count) Precomputation(operations, index);

            return Function.tcresult.ok;
        }

        /// <summary>
        /// Pops everything pushed since startat, executes those operators in push order against the
        /// same stack, and replaces the single value left on top with a constant operator. Example:
        /// [2, 3, +] is popped as [+, 3, 2], run as 2, 3, +, and the 5 it leaves is pushed as
        /// ConstExOperator(5).
        /// </summary>
        protected void Precomputation(OpStack operations, int startat)
        {
            int k = operations.Count - startat;
            var a = new ExOperator[k];
            for (int j = 0; j < k; j++)
            {
                a[j] = (ExOperator)operations.Pop();
            }
            for (int j = k - 1; j >= 0; j--)
            {
                a[j].Execute(operations);
            }
            operations.Push(new ConstExOperator(operations.Pop()));
        }

        /// <summary>
        /// Maps a type to its widening level; TypeCodes past the end of the table get -1.
        /// </summary>
        protected int ConversionIndex(Type t)
        {
            int typec = (int)Type.GetTypeCode(t);
            if (typec < NarrowingIndex.Length)
            {
                return NarrowingIndex[typec];
            }
            else
            {
                return -1;
            }
        }


        /// <summary>Whether a value of <paramref name="returntype"/> may be used where <paramref name="resulttype"/> is requested.</summary>
        internal bool CanConvert(Type resulttype, Type returntype) => BasicConversionChecking(resulttype, returntype);

        /// <summary>
        /// Example: requested Double (6) from Int32 (3) passes, requested Int32 from Double fails,
        /// and any type with a level converts to a type whose TypeCode is Object (100).
        /// </summary>
        private bool BasicConversionChecking(Type resulttype, Type returntype)
        {
            if (resulttype == returntype)
                return true; // AnyPara == AnyPara

            if (resulttype == typeof(string))
                return true; // AnyNonString == String

            int level = ConversionIndex(resulttype);

            if (level < 0)
            {
                return false;
            }

            int retlevel = ConversionIndex(returntype);

            if (retlevel < 0) return false;

            return level >= retlevel;
        }

        /// <summary>
        /// Pushes operators for each argument against the per-argument type list and returns 0 at
        /// the first argument that no form can satisfy. Otherwise it returns the constant count
        /// plus 1, negated when an array was passed where a params array is declared.
        /// </summary>
        private int InternalParameterCheck(Parameters param, Arity f, bool precompute, OpStack operations)
        {
            // extend parameter list for variable sized argument lists and param arrays
            // get method parameter types to make it easer to iterate
            var methodparam = f.MakeParameterList(param.Count);
            Type[] fn_paramtype = f.ParameterTypes;
            int constparam = 0;
            bool f_AllowParamArray = true; // AllowParamArray
            for (int ix = 0; ix < param.Count; ix++)
            {
                // does parameter match method parameter List
                Literal parameter = param[ix];
                bool ok = parameter.TypeChecking(methodparam[ix], precompute, operations);
                if (ok == false)
                {
                    // does parameter match method parameter List for Arrays
                    if (ok == false && ix < fn_paramtype.Length)
                    {
                        // Only arguments at declared positions get these retries; extra params
                        // elements must match the element type directly.
                        var t = fn_paramtype[ix];
                        if (ix == fn_paramtype.Length - 1 && f.VariableParamCount)
                        {
                            // Retry for the last, params parameter: pass a whole array of its
                            // element type instead of separate elements, which turns off building
                            // the params array.
                            methodparam[ix] = f.VariableElementType.MakeArrayType();
                            ok = parameter.TypeChecking(methodparam[ix], precompute, operations);
                            if (ok) f_AllowParamArray = false;
                        }
                        // Retry for a one-dimensional array parameter marked AllowRank(2): accept
                        // a two-dimensional array and push ArrayFlattenOperator after it.
                        if (ok == false && t.IsArray && t.GetArrayRank() == 1 && f.AllowRank[ix] == 2)
                        {
                            methodparam[ix] = t.GetElementType().MakeArrayType(2);
                            ok = parameter.TypeChecking(methodparam[ix], precompute, operations);
                            if (ok)
                            {
                                operations.Push(new ArrayFlattenOperator());
                                if (ix == fn_paramtype.Length - 1 && f.VariableParamCount)
                                {
                                    f_AllowParamArray = false;
                                }
                            }
                        }
                    }
                    if (ok == false)
                    {
                        return 0;
                    }
                }

                // An argument counts as constant when its check left a ConstExOperator on top,
                // e.g. a literal or a folded subexpression.
                if (operations.Peek().GetType() == typeof(ConstExOperator))
                    constparam++;
            }
            // The +1 keeps a successful result non-zero even with no constant arguments, so that 0
            // can signal failure.
            constparam++;

            if (!f_AllowParamArray) return -constparam;

            return constparam;
        }
    }
}
