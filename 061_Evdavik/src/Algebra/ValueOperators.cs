/*
 * Static library of typed operations, namely arithmetic, comparisons, bitwise and boolean logic,
 * and constant producers, written as public static methods so they can be looked up by name
 * through reflection. Methods resolves a list of names against this class, and Method wraps it for
 * a single name. The Arity fields at the end are built that way during type initialization, so
 * each name they use must resolve.
 */
using System;
using System.Linq;
using System.Reflection;

namespace Evdavik.Algebra
{
    public static class ValueOperators
    {
        public const string PlusFunction = "Plus";
        public const string MinusFunction = "Minus";
        public const string MinFunction = "Min";
        public const string MaxFunction = "Max";

        /// <summary>
        /// Each slot holds the public static method of that name, or null if there is none;
        /// GetMethod throws AmbiguousMatchException if overloads share the name.
        /// </summary>
        public static MethodInfo[] Methods(params string[] methods)
        {
            MethodInfo[] result = new MethodInfo[methods.Length];
            for (int i = 0 ; i < methods.Length; i++)
                result[i] = typeof(ValueOperators).GetMethod(methods[i], BindingFlags.Static | BindingFlags.Public);

            return result;
        }

        /// <summary>
        /// SingleOrDefault gives the one lookup for a single name and null for no names, and it
        /// throws when given two or more names.
        /// </summary>
        public static MethodInfo Method(params string[] methods)
        {
            return Methods(methods).SingleOrDefault();
        }

        /// <summary>
        /// Int arithmetic wraps in an unchecked context: IntAdd(int.MaxValue, 1) is int.MinValue.
        /// </summary>
        public static int IntAdd(int a, int b)
        {
            return a + b;
        }

        public static string StringAdd(string a, string b)
        {
            return a + b;
        }

        public static int IntSub(int a, int b)
        {
            return a - b;
        }

        public static int IntMul(int a, int b)
        {
            return a * b;
        }

        /// <summary>
        /// Truncates toward zero, so IntDiv(-7, 2) is -3; a b of 0 throws DivideByZeroException.
        /// </summary>
        public static int IntDiv(int a, int b)
        {
            return a / b;
        }

        public static double DoubleAdd(double a, double b)
        {
            return a + b;
        }

        public static double DoubleSub(double a, double b)
        {
            return a - b;
        }

        public static double DoubleMul(double a, double b)
        {
            return a * b;
        }

        /// <summary>
        /// Double division by zero does not throw: 1/0 is PositiveInfinity and 0/0 is NaN.
        /// </summary>
        public static double DoubleDiv(double a, double b)
        {
            return a / b;
        }


        /// <summary>
        /// Follows Math.Pow: a negative base with a fractional exponent gives NaN, and any base to
        /// the power 0 gives 1.
        /// </summary>
        public static double DoublePow(double a, double b)
        {
            return Math.Pow(a, b);
        }

        public static double DoublePi()
        {
            return Math.PI;
        }

        public static double DoubleNaN()
        {
            return double.NaN;
        }

        public static double DoublePositiveInfinity()
        {
            return double.PositiveInfinity;
        }

        public static double DoubleNegativeInfinity()
        {
            return double.NegativeInfinity;
        }

        /// <summary>
        /// The result takes the sign of a: IntMod(-7, 3) is -1; a b of 0 throws.
        /// </summary>
        public static int IntMod(int a, int b)
        {
            return a % b;
        }

        public static bool IntLess(int a, int b)
        {
            return a < b;
        }

        public static bool IntLessOrEqual(int a, int b)
        {
            return a <= b;
        }

        public static bool IntGreater(int a, int b)
        {
            return a > b;
        }

        public static bool IntGreaterOrEqual(int a, int b)
        {
            return a >= b;
        }

        public static bool IntEqual(int a, int b)
        {
            return a == b;
        }

        public static bool IntUnequal(int a, int b)
        {
            return a != b;
        }

        /// <summary>
        /// string == compares contents ordinally, and two nulls are equal.
        /// </summary>
        public static bool StringEqual(string a, string b)
        {
            return a == b;
        }

        public static bool StringUnequal(string a, string b)
        {
            return a != b;
        }

        public static bool DoubleLess(double a, double b)
        {
            return a < b;
        }

        public static bool DoubleLessOrEqual(double a, double b)
        {
            return a <= b;
        }

        public static bool DoubleGreater(double a, double b)
        {
            return a > b;
        }

        public static bool DoubleGreaterOrEqual(double a, double b)
        {
            return a >= b;
        }

        /// <summary>
        /// NaN is unequal to everything, itself included, so DoubleEqual(NaN, NaN) is false and
        /// DoubleUnequal(NaN, NaN) is true.
        /// </summary>
        public static bool DoubleEqual(double a, double b)
        {
            return a == b;
        }

        public static bool DoubleUnequal(double a, double b)
        {
            return a != b;
        }

        public static bool BoolEqual(bool a, bool b)
        {
            return a == b;
        }

        public static bool BoolUnequal(bool a, bool b)
        {
            return a != b;
        }

        /// <summary>
        /// Non-short-circuit &amp; and | are used; as parameters, both operands are evaluated
        /// before the call in any case.
        /// </summary>
        public static bool BoolAnd(bool a, bool b)
        {
            return a & b;
        }

        public static bool BoolOr(bool a, bool b)
        {
            return a | b;
        }

        public static bool BoolXor(bool a, bool b)
        {
            return a ^ b;
        }

        public static bool BoolNot(bool a)
        {
            return !a;
        }

        public static bool BoolTrue()
        {
            return true;
        }

        public static bool BoolFalse()
        {
            return false;
        }


        /// <summary>
        /// For int the shift count uses only its low five bits, so ShiftLeft(1, 33) is 2;
        /// ShiftRight keeps the sign, so ShiftRight(-8, 1) is -4.
        /// </summary>
        public static int ShiftLeft(int value, int shift)
        {
            return value << shift;
        }

        public static int ShiftRight(int value, int shift)
        {
            return value >> shift;
        }

        /// <summary>
        /// Both results arrive already evaluated as arguments; a only selects which one is
        /// returned.
        /// </summary>
        public static double DoubleIf(bool a, double resulttrue, double resultfalse)
        {
            return a ? resulttrue : resultfalse;
        }

        public static int IntAnd(int a, int b)
        {
            return a & b;
        }

        public static int IntOr(int a, int b)
        {
            return a | b;
        }

        public static int IntXor(int a, int b)
        {
            return a ^ b;
        }

        /// <summary>
        /// Bitwise complement equals -a-1: IntNot(5) is -6.
        /// </summary>
        public static int IntNot(int a)
        {
            return ~a;
        }


        #region Resolver hints

        /// <summary>
        /// is a library function, needs code generation
        /// </summary>
        public static readonly Arity DoubleAddFunction = new Arity(Method("DoubleAdd"));

        /// <summary>
        /// Each name here matches exactly one method above, so Method returns it and does not throw
        /// during type initialization.
        /// </summary>
        public static readonly Arity DoubleSubFunction = new Arity(Method("DoubleSub"));

        public static readonly Arity DoubleMulFunction = new Arity(Method("DoubleMul"));

        public static readonly Arity DoubleDivFunction = new Arity(Method("DoubleDiv"));

        #endregion
    }
}
