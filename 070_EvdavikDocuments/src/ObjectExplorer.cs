/*
 * Reads one value from an arbitrary object by member name through reflection. PathResolve looks up
 * a field, property or method by name and consumes one or two entries from the given path list.
 * Get<T> wraps it for a single public instance member and converts the result to a value type with
 * its TypeDescriptor converter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.ComponentModel;

namespace Evdavik.Documents
{
    public class ObjectExplorer
    {
        object m_object;

        public ObjectExplorer(object obj)
        {
            m_object = obj;
        }

        /// <summary>
        /// Returns default(T) when the member is missing, its value is null, or the value is
        /// neither a T nor convertible. Example: for a List&lt;int&gt; holding three items,
        /// Get&lt;int&gt;("Count") reads the Count property and returns 3. If the value were the
        /// string "42", the Int32 converter would turn it into 42.
        /// </summary>
        public T Get<T>(string name) where T : struct
        {
            var v = PathResolve(m_object, new List<string> { name }, BindingFlags.Public | BindingFlags.Instance);
            var c = TypeDescriptor.GetConverter(typeof(T));
            if (v != null)
            {
                if (v is T)
                {
                    return (T)v;
                }
                if (c.CanConvertFrom(v.GetType()))
                {
                    return (T)c.ConvertFrom(v);
                }
            }
            return default(T);
        }
        /// <summary>
        /// Only the first member matching args[0] is used. Consumed names are removed from args:
        /// one entry for a field, a plain property or a parameterless method, and two for a
        /// one-parameter indexer or method, whose argument args[1] goes to
        /// Extension.ItemParameterResolve. Any other case returns null and leaves args unchanged.
        /// </summary>
        public static Object PathResolve(object r, IList<string> args, BindingFlags Flags = BindingFlags.Default)
        {
            var a = r.GetType().GetMember(args[0], Flags);
            if (a.Length > 0)
            {
                MemberInfo m = a[0];
                switch (m.MemberType)
                {
                    case MemberTypes.Field:
                        {
                            args.RemoveAt(0);
                            return (m as FieldInfo).GetValue(r);
                        }
                    case MemberTypes.Property:
                        {
                            if ((m as PropertyInfo).GetIndexParameters().Length == 0)
                            {
                                args.RemoveAt(0);
                                return (m as PropertyInfo).GetValue(r, null);
                            }
                            else
                            {
                                if (args.Count > 1 && (m as PropertyInfo).GetIndexParameters().Length == 1)
                                {
                                    var c = Extension.ItemParameterResolve(r, m as PropertyInfo, args[1]);
                                    args.RemoveAt(0);
                                    args.RemoveAt(0);
                                    return c;
                                }
                            }
                        }
                        break;
                    case MemberTypes.Method:
                        {
                            if ((m as MethodInfo).GetParameters().Count() == 0)
                            {
                                args.RemoveAt(0);
                                return (m as MethodInfo).Invoke(r, null);
                            }
                            else
                            {
                                // A one-parameter method needs exactly two path entries, while an
                                // indexer accepts any count above one.
                                if (args.Count == 2 && (m as MethodInfo).GetParameters().Count() == 1)
                                {
                                    var c = Extension.ItemParameterResolve(r, m as MethodInfo, args[1]);
                                    args.RemoveAt(0);
                                    args.RemoveAt(0);
                                    return c;
                                }


                            }
                        }
                        break;
                }
            }
            return null;
        }
    }
}
