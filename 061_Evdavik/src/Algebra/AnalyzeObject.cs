/*
 * Describes an object either as flat text or as a tree. ObjectToString lists public fields and
 * properties as name=value lines. Analyze walks the object graph: it builds a root AnalyzedItem
 * for the source and hands a RecursionPreventer's ChildFunc to SelectTree, which asks it for each
 * node's children. ChildFunc expands arrays and other enumerables element by element, and other
 * objects by their fields and readable non-indexed properties. Type and member filters prune
 * nodes, and one visited set per Analyze call stops a shared or cyclic object from being expanded
 * twice.
 */
using System;
using System.Reflection;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Algebra
{
    public class AnalyzeObject
    {
        /// <summary>
        /// Fields come first, then properties, each as name=value, joined by newlines. For example,
        /// a field X holding 1 and a property Y holding "a" give "X=1\nY=a".
        /// </summary>
        public static string ObjectToString(object obj)
        {
            string output;            
            IEnumerable<string> fields =
                from fi in obj.GetType().GetFields() select string.Format("{0}={1}", fi.Name, fi.GetValue(obj));
            IEnumerable<string> properties =
                from pi in obj.GetType().GetProperties()
                where pi.CanRead && pi.GetIndexParameters().Length == 0
                select string.Format("{0}={1}", pi.Name, pi.GetValue(obj, null));
            IEnumerable<string> both = fields.Concat(properties);
            output = String.Join("\n", both);
            return output;
        }

        /// <summary>
        /// Nothing is visited until the result is enumerated, because of yield. The root has an
        /// empty name and the source's runtime type. A null source gives a root that ChildFunc
        /// treats as having no children.
        /// </summary>
        public static IEnumerable<AnalyzedItem> Analyze(
            object source, ITypeFilter filter, IMemberFilter memberfilter, params Type[] ignoreTypes)
        {
            // The ignoreTypes are merged into the built-in type filter, which already rejects
            // delegates.
            var prevent = new RecursionPreventer(filter,memberfilter,ignoreTypes);
            var treedata = new AnalyzedItem(string.Empty, source?.GetType(), source);
            foreach (var item in treedata.SelectTree(prevent.ChildFunc))
                yield return item;
        }


        /// <summary>
        /// A type rejected here is dropped from the tree entirely, not just left unexpanded.
        /// </summary>
        public interface ITypeFilter
        {
            bool Allow(Type t);
        }
        /// <summary>
        /// A member rejected here is dropped together with the value it holds.
        /// </summary>
        public interface IMemberFilter 
        {
            bool Allow(MemberInfo t);
        }

        /// <summary>
        /// Rejects any type assignable to a registered type, so registering a base class or
        /// interface also rejects every type derived from it. With nothing registered it allows
        /// everything.
        /// </summary>
        public class TypeFilter : ITypeFilter
        {
            readonly List<Type> ignoreTypes;
            public TypeFilter()
            {
                this.ignoreTypes = new List<Type>();
            }
            public void Add(Type type)
            {
                this.ignoreTypes.Add(type);
            }
            public void AddRange(IEnumerable<Type> types)
            {
                this.ignoreTypes.AddRange(types);                
            }
            public bool Allow(Type t)
            {
                foreach (var item in this.ignoreTypes)
                {
                    // For example, with Delegate registered, Action is rejected because
                    // Delegate.IsAssignableFrom(typeof(Action)) is true.
                    if (item.IsAssignableFrom(t))
                        return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Records which collection an element came from and its position in it. ArrayItem is null
        /// when the enumerable is not an IList.
        /// </summary>
        public class ArrayContainer
        {
            public IList ArrayItem;
            public int nIndex;
        }

        class RecursionPreventer
        {
            /// <summary>
            /// Holds expandable values already admitted. HashSet uses the objects' own Equals and
            /// GetHashCode, so two distinct objects that compare equal count as one.
            /// </summary>
            readonly HashSet<object> hashset;
            readonly List<ITypeFilter> filter;
            readonly List<IMemberFilter> memberfilter;
            const BindingFlags flags = BindingFlags.Instance | 
                BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.FlattenHierarchy;

            /// <summary>
            /// Always places the delegate-rejecting TypeFilter at index 0, which the other
            /// constructor casts back to add more types.
            /// </summary>
            public RecursionPreventer()
            {
                this.hashset = new HashSet<object>();
                this.memberfilter = new List<IMemberFilter>();
                this.filter = new List<ITypeFilter>();
                var tf = new TypeFilter();
                tf.Add(typeof(Delegate));                
                this.filter.Add(tf);
            }
            public RecursionPreventer(ITypeFilter moreFilter, IMemberFilter member, IEnumerable<Type> ignoreTypes)
                : this()
            {
                if (ignoreTypes != null)
                    ((TypeFilter)this.filter[0]).AddRange(ignoreTypes);
                if (moreFilter != null)
                    this.filter.Add(moreFilter);
                if (member != null)
                    this.memberfilter.Add(member);
            }
            /// <summary>
            /// Returns children in this order of checks: none for a null value or a non-expandable
            /// type; elements for arrays; elements for other enumerables; otherwise fields and
            /// properties. Because System.* types are caught first, List&lt;T&gt; and string are
            /// never expanded, so the enumerable branch only reaches non-System types.
            /// </summary>
            public IEnumerable<AnalyzedItem> ChildFunc(AnalyzedItem root)
            {
                var t = root.ActualType;
                if( root.value == null || IgnoreTypeChildren(t))
                    return Array.Empty<AnalyzedItem>();

                if (t.IsArray)
                {
                    // An array of a non-System struct passes the earlier check but stops here,
                    // because its element type is a value type.
                    if (IgnoreTypeChildren(t.GetElementType()))
                        return Array.Empty<AnalyzedItem>();
                    // Elements are named "[i]", inherit the parent's MemberInfo and take the
                    // array's declared element type. The query is lazy, so CheckRecursion marks
                    // values only as the caller enumerates it.
                    return (from x in ((Array)root.value).Cast<object>().Select((x, i) => new AnalyzedItem(root.path, 
                        string.Format("[{0}]", i), root.MemberInfo, t.GetElementType(), x, new ArrayContainer() { ArrayItem = root.value as IList, nIndex = i })) 
                            where CheckRecursion(x) select x);
                }
                else if (typeof(IEnumerable).IsAssignableFrom(t))
                {
                    // Unlike arrays, each element here carries its own runtime type.
                    return (from x in ((IEnumerable)root.value).Cast<object>().Select((x, i) => new AnalyzedItem(root.path, 
                        string.Format("[{0}]", i), root.MemberInfo, x?.GetType(), x, new ArrayContainer() { ArrayItem = root.value as IList, nIndex = i })) 
                            where CheckRecursion(x) 
                            select x);
                }
                else
                {
                    var nfl = from y in t.GetFields(flags)
                              where !y.IsSpecialName
                              select Create(y, root);
                    var nprop = from y in t.GetProperties(flags)
                                where y.CanRead && y.GetIndexParameters().Length == 0
                                where !y.IsSpecialName
                                select Create(y, root);
                    // Fields precede properties, so when a field and a property lead to the same
                    // object, the field's node is kept.
                    var query =
                        from x in nfl.Concat(nprop)                                
                        where CheckRecursion(x)                        
                        select x;
                    IEnumerable<AnalyzedItem> result = null;
                    // ToList runs every getter and every CheckRecursion call now, so a failure is
                    // caught here instead of surfacing later in the caller's enumeration.
                    try { result = query.ToList(); }
                    catch (Exception) {  }
                    return result;
                }
            }

            /// <summary>
            /// A throwing getter becomes a node holding a placeholder string, so its siblings are
            /// still read. Being a string, that node is a leaf.
            /// </summary>
            private AnalyzedItem Create(PropertyInfo y, AnalyzedItem root)
            {
                try
                {
                    return new AnalyzedItem(root.path, y.Name, y, y.GetValue(root.value), root.value);
                }
                catch {
                    return new AnalyzedItem(root.path, y.Name, y, "<Failed getting value>", root.value);
                }
            }

            /// <summary>
            /// Same fallback as the property overload, for fields that cannot be read.
            /// </summary>
            private AnalyzedItem Create(FieldInfo y, AnalyzedItem root)
            {
                try { 
                return new AnalyzedItem(root.path, y.Name, y, y.GetValue(root.value), root.value);
                }
                catch
                {
                    return new AnalyzedItem(root.path, y.Name, y, "<Failed getting value>", root.value);
                }
            }

            /// <summary>
            /// A filtered type is dropped altogether, while value types and types whose full name
            /// starts with "System." appear as leaves. A null type short-circuits in
            /// IgnoreTypeInstance before IsValueType is read.
            /// </summary>
            private bool IgnoreTypeChildren(Type t)
            {
                return IgnoreTypeInstance(t) || t.IsValueType || t.FullName.StartsWith("System.");
            }

            /// <summary>
            /// A null type counts as ignored, and one rejecting filter is enough.
            /// </summary>
            private bool IgnoreTypeInstance(Type t)
            {
                if (t == null)
                    return true;
                foreach (var f in filter)
                {
                    if (f.Allow(t) == false)
                        return true;
                }
                return false;
            }
            /// <summary>
            /// A null member, as for collection elements without one, is never ignored.
            /// </summary>
            bool IgnoreMember(MemberInfo t) {
                if( t == null)
                    return false;
                foreach (var f in this.memberfilter)
                {
                    if (f.Allow(t) == false)
                        return true;
                }
                return false;
            }


            /// <summary>
            /// Leaves (null values or non-expandable types) are admitted without touching the set,
            /// so repeated numbers or strings all appear. An expandable object is admitted once: if
            /// two properties reference the same instance, the second is dropped.
            /// </summary>
            private bool CheckRecursion(AnalyzedItem test)
            {
                if (IgnoreMember(test.MemberInfo))
                    return false;
                var t =test.ActualType;
                if (IgnoreTypeInstance(t))
                    return false;
                if (test.value == null || IgnoreTypeChildren(t))
                    return true;
                if (hashset.Contains(test.value))
                    return false;
                hashset.Add(test.value);
                return true;
            }
        }
    }
}
