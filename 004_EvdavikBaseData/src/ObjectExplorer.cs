/*
 * Reads a value from an object by member name through reflection. PathResolve resolves only the
 * first name in the list against a field, a parameterless property or method, or a one-parameter
 * indexer or method whose argument is the next list entry. It removes the consumed entries from
 * the caller's list and returns the value, or null when nothing matches. Get wraps this for a
 * single public instance member and turns the result into struct T directly, by TypeDescriptor
 * conversion, or falls back to default(T).
 */
using Evdavik.Algebra;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;

namespace Evdavik.BaseData
{
	public class ObjectExplorer
	{
		private object m_object;

		public ObjectExplorer(object obj)
		{
			m_object = obj;
		}
		/// <summary>
		/// Example: Get&lt;int&gt;("Count") on a List returns the boxed int unchanged; a member
		/// returning the string "42" converts to 42; an unknown name gives 0.
		/// </summary>
		public T Get<T>(string name) where T : struct
		{
			// A fresh list is passed because PathResolve removes entries from it.
			var result = PathResolve(m_object, new List<string> { name }, BindingFlags.Public | BindingFlags.Instance);
			var conv = TypeDescriptor.GetConverter(typeof(T));
			if (result is T)
				return (T)result;
			if (result != null && conv.CanConvertFrom(result.GetType()))
				return (T)(conv.ConvertFrom(result));
			else
				return new T();
		}

		public static object PathResolve(object r, IList<string> args, BindingFlags Flags = BindingFlags.Default)
		{
			object res;

			// Flags must include Instance or Static and Public or NonPublic; with the Default
			// value no member is found and null is returned. Among overloads only the first member
			// found is tried.
			var result = r.GetType().GetMember(args[0], Flags);
			if (result.Length > 0)
			{
				var x = result[0];
				switch (x.MemberType)
				{
					case MemberTypes.Field:
						{
							args.RemoveAt(0);
							res = (x as FieldInfo).GetValue(r);
							return res;
						}
					case MemberTypes.Property:
						{
							if ((x as PropertyInfo).GetIndexParameters().Length == 0)
							{
								args.RemoveAt(0);
								res = (x as PropertyInfo).GetValue(r, null);
								return res;
							}
							else
							{
								// Indexer case: with args ["Item","3"], the second entry is the
								// index argument and both entries are consumed.
								if (args.Count > 1 && (x as PropertyInfo).GetIndexParameters().Length == 1)
								{
									var fix = Extension.ItemParameterResolve(r, x as PropertyInfo, args[1]);
									args.RemoveAt(0);
									args.RemoveAt(0);
									return fix;
								}
							}
							break;
						}
					case MemberTypes.Method:
						{
							if ((x as MethodInfo).GetParameters().Length == 0)
							{
								args.RemoveAt(0);
								var nf = (x as MethodInfo).Invoke(r, null);
								return nf;
							}
							else
							{
								// Unlike the indexer case, a one-parameter method needs exactly
								// two entries left.
								if (args.Count == 2 && (x as MethodInfo).GetParameters().Length == 1)
								{
									var fix = Extension.ItemParameterResolve(r, x as MethodInfo, args[1]);
									args.RemoveAt(0);
									args.RemoveAt(0);
									return fix;
								}
							}
							break;
						}
					default:
						break;
				}
			}
			// Null means either no usable member or a member whose value is null; the two cases
			// cannot be told apart.
			return null;
		}
	}
}
