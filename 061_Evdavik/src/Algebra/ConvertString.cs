/*
 * Parses a string into a value of a requested runtime type, choosing the parser from the type's
 * TypeCode and using invariant number formatting unless a NumberFormatInfo is passed. The general
 * TryConvertTo returns the boxed value and a success flag. The float and double overloads call it,
 * unbox the result and put a fail value in place on failure. The ConvertTo helpers parse directly
 * with the invariant format and return a fail value or null instead of a flag.
 */
#region Using

using System;
using System.Globalization;

#endregion

namespace Evdavik.Algebra
{
    public static class ConvertString
    {
        public static bool TryConvertTo(this string input, Type requested, out object result, NumberFormatInfo info = null)
        {

			// A null format falls back to the invariant one, so "1.5" always reads '.' as the
			// decimal separator whatever the thread culture is.
			if (info == null)
				info = NumberFormatInfo.InvariantInfo;

			bool ok;

			// For an enum type GetTypeCode gives the code of its underlying integer type, so such
			// a request yields a boxed integer rather than an enum value.
			TypeCode tc = Type.GetTypeCode(requested);
			switch (tc)
			{
				case TypeCode.String:
					// The input is returned unchanged, including null, and this case always
					// reports success.
					result = input; 
					return true;
				case TypeCode.Boolean:
					ok = bool.TryParse(input, out bool b);
					result = ok ? (object)b : null;
					return ok;
				case TypeCode.Char:
					ok = char.TryParse(input, out char c);
					result = ok ? (object)c : null;
					return ok;
				case TypeCode.SByte:
					// NumberStyles.Integer allows surrounding white space and a leading sign but
					// no decimal point, so "12.0" fails for every integer type, and an
					// out-of-range value such as "300" for byte fails instead of wrapping.
					ok = sbyte.TryParse(input, NumberStyles.Integer, info, out sbyte s);
					result = ok ? (object)s : null;
					return ok;
				case TypeCode.Byte:
					ok = byte.TryParse(input, NumberStyles.Integer, info, out byte by);
					result = ok ? (object)by : null;
					return ok;
				case TypeCode.Int16:
					ok = short.TryParse(input, NumberStyles.Integer, info, out short sh);
					result = ok ? (object)sh : null;
					return ok;
				case TypeCode.UInt16:
					ok = ushort.TryParse(input, NumberStyles.Integer, info, out ushort us);
					result = ok ? (object)us : null;
					return ok;
				case TypeCode.Int32:
					ok = int.TryParse(input, NumberStyles.Integer, info, out int i);
					result = ok ? (object)i : null;
					return ok;
				case TypeCode.UInt32:
					ok = uint.TryParse(input, NumberStyles.Integer, info, out uint ui);
					result = ok ? (object)ui : null;
					return ok;
				case TypeCode.Int64:
					ok = long.TryParse(input, NumberStyles.Integer, info, out long d);
					result = ok ? (object)d : null;
					return ok;
				case TypeCode.UInt64:
					ok = ulong.TryParse(input, NumberStyles.Integer, info, out ulong ud);
					result = ok ? (object)ud : null;
                    return ok;
                case TypeCode.Single:
					// NumberStyles.Float allows a decimal point and an exponent but no thousands
					// separator: "1e3" gives 1000, while "1,000" fails.
					ok = float.TryParse(input, NumberStyles.Float, info, out float fl);
					result = ok ? (object)fl : null;
					return ok;
				case TypeCode.Double:
					ok = double.TryParse(input, NumberStyles.Float, info, out double dd);
					result = ok ? (object)dd : null;
					return ok;
				case TypeCode.Decimal:
					ok = decimal.TryParse(input, NumberStyles.Float, info, out decimal dm);
					result = ok ? (object)dm : null;
					return ok;
				case TypeCode.DateTime:
					// Dates always use the invariant date format, whatever info says, and
					// AssumeLocal treats a string without a time zone as local time.
					ok = DateTime.TryParse(input, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AssumeLocal, out DateTime dt);
					result = ok ? (object)dt : null;
					return ok;
				default:
					try
					{
						// Reached for the Object, DBNull and Empty type codes; any exception from
						// ChangeType turns into a false result with a null value.
						result = Convert.ChangeType(input, requested, CultureInfo.InvariantCulture);
						return true;
					}
					catch (Exception)
					{
						result = null;
						return false;
					}
			}
		}


		/// <summary>
		/// On failure result holds FailValue, NaN by default, so callers may test either the return
		/// value or the number. The unboxing cast holds because the Double branch always boxes a
		/// double.
		/// </summary>
		public static bool TryConvertTo(this string input, out double result, double FailValue = double.NaN)
        {
			if (TryConvertTo(input, typeof(double), out object o))
			{
				result = (double)o;
				return true;
			}
			result = FailValue;
			return false;
        }

        public static bool TryConvertTo(this string input, out float result, float FailValue = float.NaN)
        {
            if (TryConvertTo(input, typeof(float), out object o))
            {
                result = (float)o;
                return true;
            }
            result = FailValue;
            return false;
        }


        /// <summary>
        /// Uses the same parse as the double branch above without boxing; for example "abc" gives
        /// FailValue, NaN by default.
        /// </summary>
        public static double ConvertToDouble(this string input, double FailValue = double.NaN)
        {
            double d;
            if (double.TryParse(input, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out d))
                return d;
            else
                return FailValue;
        }


        public static float ConvertToSingle(this string input, float FailValue = float.NaN)
        {
            float d;
            if (float.TryParse(input, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out d))
                return d;
            else
                return FailValue;
        }


        /// <summary>
        /// The invariant parse accepts the text "NaN", so returning null rather than a sentinel
        /// keeps a parsed NaN apart from a failed parse.
        /// </summary>
        public static double? ConvertToNDouble(this string input)
        {
            double d;
            if (double.TryParse(input, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out d))
                return d;
            else
                return null;

        }

        public static float? ConvertToNSingle(this string input)
        {
            float d;
            if (float.TryParse(input, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out d))
                return d;
            else
                return null;

        }



    }

}
