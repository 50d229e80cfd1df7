/*
 * Classifies and changes float and double values by reading their IEEE 754 bit patterns through
 * unsafe pointer casts. An exponent of all ones (0x7FF for double, 0xFF for float) marks infinity
 * or NaN, and a nonzero mantissa with it marks NaN. The special-NaN helpers store a small index in
 * a NaN's mantissa and read it back.
 */
using System;
using System.Globalization;

namespace Evdavik.Numerics
{
	public static class DoubleExtension
	{
		public static unsafe bool IsNaNOrInfinity(this double d)
		{
			return (*(long*)&d & 0x7FF0000000000000) == 0x7FF0000000000000;
		}
		public static unsafe bool IsNaNOrInfinity(double* d)
		{
			return (*(long*)d & 0x7FF0000000000000) == 0x7FF0000000000000;
		}
		public static unsafe bool IsNumber(this double? d)
		{
			return d.HasValue && !d.Value.IsNaNOrInfinity();
		}
		public static unsafe bool IsNaNOrInfinityOrNegative(this double d)
		{
			// Read as unsigned, any set sign bit gives at least 0x8000000000000000, so every
			// negative value counts, including -0.0.
			return ((ulong)(*(long*)&d) >= 0x7FF0000000000000UL);
		}
		public static unsafe bool IsNonNegativeNumber(this double d)
		{
			// +0.0 passes, but -0.0 fails because its sign bit is set.
			return ((ulong)(*(long*)&d) < 0x7FF0000000000000UL);
		}
		public static unsafe bool IsNaNOrInfinityOrMinOrMax(this double d)
		{
			// Sign bit cleared: 0x7FEFFFFFFFFFFFFF is double.MaxValue, so MinValue, negative
			// infinity and NaN with either sign match as well.
			return (*(long*)&d & 0x7FFFFFFFFFFFFFFF) >= 0x7FEFFFFFFFFFFFFF;
		}
		public static unsafe bool IsNumber(this double d)
		{
			return (*(long*)&d & 0x7FF0000000000000) != 0x7FF0000000000000;
		}
		public static unsafe bool IsNaN(this double d)
		{
			// Clearing the sign and comparing above infinity's pattern leaves only nonzero
			// mantissas.
			return ((ulong)(*(long*)&d & 0x7FFFFFFFFFFFFFFF) > 0x7FF0000000000000UL);
		}

		public static unsafe double SmallesPossibleAbsoluteIncrease(this double d)
		{
			// Adding one to the bits moves one step away from zero: 1.0 becomes
			// 1.0000000000000002, a negative value grows in magnitude, and double.MaxValue becomes
			// positive infinity.
			ulong i = (ulong)(*(long*)&d) + 1;
			return *(double*)&i;
		}
		public static unsafe float SmallesPossibleAbsoluteIncrease(this float d)
		{
			uint i = *(uint*)&d + 1;
			return *(float*)&i;
		}

		public static bool NearlyEqual(this double d, double other, double tolerance)
		{
			return Math.Abs(d - other) < tolerance;
		}
		public static unsafe bool NearlyEqual(this double d, double other)
		{
			long a = *(long*)&d;
			ulong b = (ulong)(*(long*)&other);
			// Equal only when all but the lowest 8 mantissa bits match, so neighbours on either
			// side of such a 256-step block compare unequal.
			return (a & unchecked((long)0xFFFFFFFFFFFFFF00UL)) == unchecked((long)(b & 0xFFFFFFFFFFFFFF00UL));
		}

		public static double CreateSpecialDoubleNaN(uint nIndex)
		{
			// Index 0 would leave the mantissa empty and yield infinity, so the standard NaN is
			// returned instead.
			if (nIndex == 0)
				return double.NaN;
			return BitConverter.Int64BitsToDouble(0x7FF0000000000000 | (long)nIndex);
		}
		public static unsafe float CreateSpecialSingleNaN(uint nIndex)
		{
			if (nIndex == 0)
				return float.NaN;
			nIndex |= 0x7F800000u;
			return *(float*)&nIndex;
		}
		public static unsafe uint GetSpecialNaN(this double d)
		{
			if ((*(long*)&d & 0x7FFFFFFFFFFFFFFF) <= 0x7FF0000000000000)
				throw new InvalidOperationException("value is not NaN");
			// Reads the first four bytes, which on little-endian platforms are the low 32 mantissa
			// bits, where CreateSpecialDoubleNaN put the index.
			return *(uint*)&d;
		}
		public static unsafe uint GetSpecialNaN(this float f)
		{
			uint n = *(uint*)&f & 0x7FFFFFFFu;
			if (n <= 0x7F800000u)
				throw new InvalidOperationException("value is not NaN");
			return n & 0x7FFFFF;
		}

		public static unsafe bool IsNaNOrInfinity(this float f)
		{
			return (*(int*)&f & 0x7F800000) == 0x7F800000;
		}
		public static unsafe bool IsNumber(this float f)
		{
			return (*(int*)&f & 0x7F800000) != 0x7F800000;
		}
		public static unsafe bool IsNaNOrInfinity(float* f)
		{
			return (*(int*)f & 0x7F800000) == 0x7F800000;
		}
		public static unsafe bool IsNaN(this float f)
		{
			return (*(int*)&f & 0x7FFFFFFF) > 0x7F800000;
		}

		public static string ToInvariant(this float value)
		{
			return value.ToString(NumberFormatInfo.InvariantInfo);
		}
		public static string ToInvariant(this double value)
		{
			return value.ToString(NumberFormatInfo.InvariantInfo);
		}
		public static string ToInvariant(this double? value)
		{
			if (!value.HasValue)
				return null;
			return value.Value.ToString(NumberFormatInfo.InvariantInfo);
		}
		public static string ToInvariant(this int value)
		{
			return value.ToString(NumberFormatInfo.InvariantInfo);
		}
	}
}
