/*
 * Reflection and formatting helpers: dumping an object's public members as name=value lines,
 * joining arrays, flattening sequences, naming enum flags, estimating field size and replacing
 * text regardless of case.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Evdavik.Numerics
{
	public static class DumpObject
	{
		public static string ObjectToString(object obj)
		{
			// GetFields and GetProperties without flags return public members, static ones
			// included; fields come before properties, one per line.
			IEnumerable<string> fields = obj.GetType().GetFields().Select(fi => string.Format("{0}={1}", fi.Name, fi.GetValue(obj)));
			IEnumerable<string> properties = obj.GetType().GetProperties().Where(pi => pi.CanRead && pi.GetIndexParameters().Length == 0).Select(pi => string.Format("{0}={1}", pi.Name, pi.GetValue(obj, null)));
			return string.Join("\n", fields.Concat(properties));
		}
		public static string ArrayToString(this double[] array, string format, string delimiter)
		{
			if (array == null)
				return "(null)";
			// ToString(format) uses the current culture.
			return string.Join(delimiter, array.Select(t => t.ToString(format)).ToArray());
		}

		public static string ArrayToString<T>(this T[] array, string delimiter)
		{
			if (array == null)
				return "(null)";
			return string.Join(delimiter, array.Select(t => t == null ? "(null)" : t.ToString()).ToArray());
		}

		public static IEnumerable<T> UnionRange<R, T>(this IEnumerable<R> items, Func<R, IEnumerable<T>> selector)
		{
			// Collects eagerly, keeping order and duplicates.
			List<T> myResult = new List<T>();
			foreach (R r in items)
			{
				myResult.AddRange(selector(r));
			}
			return myResult;
		}

		public static string FlagsToString(this Enum value)
		{
			var names = Enum.GetNames(value.GetType());
			var values = Enum.GetValues(value.GetType()).Cast<Enum>().ToArray();
			var parts = new System.Collections.Generic.List<string>();
			for (int i = 0; i < names.Length; i++)
			{
				// A zero-valued member is named only when the value itself is zero, and then
				// nothing else is added. Example with None=0, A=1, B=2, AB=3: value 3 gives
				// "A|B|AB", 0 gives "None", and 4 gives an empty string.
				if (((IConvertible)values[i]).ToInt32(null) == 0)
				{
					if (((IConvertible)value).ToInt32(null) == 0)
					{
						parts.Add(names[i]);
						break;
					}
					// else do not add 0
				}
				else if (value.HasFlag(values[i]))
					parts.Add(names[i]);
			}
			return string.Join("|", parts.ToArray());
		}

		public static int ObjectSize(this object obj)
		{
			return ObjectSize(obj.GetType());
		}
		public static int ObjectSize(this Type t)
		{
			// Rough estimate summing a fixed size per type code, with references and non-primitive
			// structs counted as 4 and no padding or header. Example: an int, a double and a
			// string give 4 + 8 + 4 = 16.
			int nResult = 0;
			foreach (var fi in t.GetFields(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public))
			{
				if (fi.FieldType.IsValueType)
				{
					switch (Type.GetTypeCode(fi.FieldType))
					{
						case TypeCode.Boolean:
							nResult += 1;
							break;
						case TypeCode.Char:
							nResult += 2;
							break;
						case TypeCode.SByte:
						case TypeCode.Byte:
							nResult += 1;
							break;
						case TypeCode.Int16:
						case TypeCode.UInt16:
							nResult += 2;
							break;
						case TypeCode.Int32:
						case TypeCode.UInt32:
							nResult += 4;
							break;
						case TypeCode.Int64:
						case TypeCode.UInt64:
							nResult += 8;
							break;
						case TypeCode.Single:
							nResult += 4;
							break;
						case TypeCode.Double:
							nResult += 8;
							break;
						case TypeCode.Decimal:
							nResult += 16;
							break;
						case TypeCode.DateTime:
							nResult += 8;
							break;
						default:
							nResult += 4;
							break;
					}
				}
				else
					nResult += 4;
			}
			return nResult;
		}

		/// <summary>Ignore case replacing one string by another; recursive version</summary>
		/// <param name="item">original text</param>
		/// <param name="oldstring">old text to find and replace</param>
		/// <param name="newstring">new text which should replace all old texts</param>
		public static string ReplaceIgnoreCase(string item, string oldstring, string newstring)
		{
			// Recursion continues after the inserted text, so a replacement containing the old
			// text is not replaced again. Example: ("axbX", "x", "y") gives "ayby".
			int pos = item.ToLower().IndexOf(oldstring.ToLower());
			// The length check stops endless recursion, since IndexOf of an empty string is 0.
			if (pos >= 0 && oldstring.Length > 0)
				item =
						item.Substring(0, pos) +
						newstring +
						ReplaceIgnoreCase(item.Substring(pos + oldstring.Length),
							 oldstring, newstring);
			return item;
		}
	}
}
