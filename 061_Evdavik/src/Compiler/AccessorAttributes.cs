/*
 * Defines typed attribute ids for compiler properties, plus extension accessors that read and
 * write them on attributed items. Boolean flags are read straight through GetAttribute. Numeric
 * values such as the steady-constant value are stored as invariant-culture strings by
 * SetAttributeNumeric and parsed back by GetAttributeNumeric, with text tokens for NaN and
 * infinities. The Synonym helpers follow chains of Synonym attributes until they reach an entry
 * that has none. TrySetAttribute sets an attribute known only by name and string value: it looks
 * up the registered id, converts the string to the id's type code and invokes the generic
 * SetAttribute through a reflection method cached per type code.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using Evdavik.Algebra.Attributes;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
    public static class AccessorAttributes
    {
        /// <summary>
        /// Each id pairs a registered attribute name with the value type stored under it; bool ids
        /// are read as flags, and string ids hold either text or numbers in the string form written
        /// by SetAttributeNumeric.
        /// </summary>
        public static readonly AttrID<Prop, bool> IgnoreAttribute = new AttrID<Prop, bool>("Ignore");
        public static readonly AttrID<Prop, bool> IgnoreMemberAttribute = new AttrID<Prop, bool>("IgnoreMember");
        public static readonly AttrID<Prop, bool> AddAttribute = new AttrID<Prop, bool>("Add");
        public static readonly AttrID<Prop, bool> MulAttribute = new AttrID<Prop, bool>("Mul");
        public static readonly AttrID<Prop, bool> SteadyConstantAttribute = new AttrID<Prop, bool>("SteadyConstant");
        public static readonly AttrID<Prop, string> ConstantValueAttribute = new AttrID<Prop, string>("ConstantValue");
        public static readonly AttrID<Prop, bool> ChangelessAttribute = new AttrID<Prop, bool>("Changeless");
        /// <summary>
        /// Registered under the name "External", which is the key TrySetAttribute must be given to
        /// reach this id.
        /// </summary>
        public static readonly AttrID<Prop, bool> AccessorAttribute = new AttrID<Prop, bool>("External");
        public static readonly AttrID<Prop, bool> InternalAttribute = new AttrID<Prop, bool>("Internal");
        public static readonly AttrID<Prop, string> SynonymAttribute = new AttrID<Prop, string>("Synonym");
        public static readonly AttrID<Prop, string> CommentAttribute = new AttrID<Prop, string>("Comment");
        public static readonly AttrID<Prop, bool> ReplacedAttribute = new AttrID<Prop, bool>("Replaced");
        public static readonly AttrID<Prop, bool> RemovedAttribute = new AttrID<Prop, bool>("Removed");
        public static readonly AttrID<Prop, bool> PredecessorAttribute = new AttrID<Prop, bool>("Predecessor");
        public static readonly AttrID<Prop, string> PredFirstAttribute = new AttrID<Prop, string>("PredFirst");

        public static readonly AttrID<Prop, string> XmlNameAttr = new AttrID<Prop, string>("XmlName");
        public static readonly AttrID<Prop, bool> NoSumAttribute = new AttrID<Prop, bool>("NoSum");
        public static readonly AttrID<Prop, string> InitializeAttribute = new AttrID<Prop, string>("Initialize");

        public static bool Internal(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>( InternalAttribute); }
        public static bool Accessor(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(AccessorAttribute); }
        public static bool SteadyConstant(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(SteadyConstantAttribute); }
        /// <summary>
        /// Marks the item as a steady constant and stores the value as text under ConstantValue;
        /// ConstantValue() reads it back as a double, so 3 stored here is read as 3.0.
        /// </summary>
        public static void SetSteadyConstant(this IAttributed pvt, object value)
        {
            pvt.SetAttribute(SteadyConstantAttribute, true);
            pvt.SetAttributeNumeric(ConstantValueAttribute, value);
        }
        public static bool Ignore(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(IgnoreAttribute); }
        public static bool IgnoreMember(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(IgnoreMemberAttribute); }
        /// <summary>
        /// Returns 0.0 when no value was stored, because GetAttributeNumeric maps a missing or
        /// empty string to default.
        /// </summary>
        public static double ConstantValue(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttributeNumeric<double>(ConstantValueAttribute); }
        public static bool AskAdd(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(AddAttribute); }
        public static bool AskMul(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(MulAttribute); }
        public static bool Changeless(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(ChangelessAttribute); }
        public static bool NoSum(this IReadonlyAttributed<Prop> pvt) { return pvt.GetAttribute<bool>(NoSumAttribute); }
        /// <summary>
        /// Follows the Synonym chain: if this template names a synonym, the named template is
        /// looked up in template and resolved again until one without a synonym is reached; a null
        /// pvt returns null because its attribute reads as null.
        /// </summary>
        public static PropertyValueTemplate Synonym(this PropertyValueTemplate pvt, IReadonlyTemplate template)
        {
            var item = pvt?.GetAttribute<string>(SynonymAttribute);
            
            if (string.IsNullOrEmpty(item)) return pvt;

            return Synonym(template.GetTemplate(item), template);
        }
        /// <summary>
        /// Resolves a name through Synonym attributes, looking each name up first in the source
        /// template and then in template itself; a name that is not found or has no synonym is
        /// returned unchanged, so a→b, where b has no synonym, gives b.
        /// </summary>
        public static string Synonym(this IReadonlyTemplate template, string item)
        {
            var tsyn = template.SourceTemplate.GetTemplate(item) ?? template.GetTemplate(item);

            var newsyn = tsyn?.GetAttribute<string>(SynonymAttribute);

            if (string.IsNullOrEmpty(newsyn)) return item;

            return Synonym(template, newsyn);
        }

        /// <summary>
        /// Both the item and the value must be non-null, otherwise ArgumentNullException is thrown.
        /// </summary>
        public static void SetAttributeNumeric(this IAttributed item, AttrID<Prop, string> key, object value)
        {
            if (item == null) throw new ArgumentNullException();
            if (value == null) throw new ArgumentNullException();

            // Formattable values are written with the invariant culture, so 2.5 is stored as "2.5"
            // even where the current culture would write "2,5"; other values use plain ToString.
            if (value is IFormattable)
            {
                string sval = null;

                // NaN and the infinities get fixed text tokens, which GetAttributeNumeric matches
                // exactly before any general parsing.
                if (value is double)
                {
                    if (double.IsNaN((double) value)) sval = "double.NaN";
                    else if (double.IsNegativeInfinity((double) value)) sval = "double.NegativeInfinity";
                    else if (double.IsPositiveInfinity((double) value)) sval = "double.PositiveInfinity";
                }
                else if (value is float)
                {
                    if (float.IsNaN((float) value)) sval = "float.NaN";
                    else if (float.IsNegativeInfinity((float) value)) sval = "float.NegativeInfinity";
                    else if (float.IsPositiveInfinity((float) value)) sval = "float.PositiveInfinity";
                }
                if (string.IsNullOrEmpty(sval))
                    sval = ((IFormattable) value).ToString(null, CultureInfo.InvariantCulture);
                item.SetAttribute(key, sval);
            }
            else item.SetAttribute(key, value.ToString());
        }
        /// <summary>
        /// Reads a value written by SetAttributeNumeric and converts it to T.
        /// </summary>
        public static T GetAttributeNumeric<T>(this IReadonlyAttributed<Prop> item, AttrID<Prop, string> key) where T : struct
        {
            var sval = item.GetAttribute<string>(key);
            // A missing or empty value yields default(T), for example 0 for int.
            if (string.IsNullOrEmpty(sval)) return new T();
            try
            {
                // Special tokens are boxed as double or float and then unboxed to T; if T is
                // another type, such as reading "float.NaN" as double, the unboxing throws and is
                // reported below.
                if (sval == "double.NaN") return (T) (object) double.NaN;
                if (sval == "double.NegativeInfinity")
                    return (T) (object) double.NegativeInfinity;
                if (sval == "double.PositiveInfinity")
                    return (T) (object) double.PositiveInfinity;
                if (sval == "float.NaN") return (T) (object) float.NaN;
                if (sval == "float.NegativeInfinity") return (T) (object) float.NegativeInfinity;
                if (sval == "float.PositiveInfinity") return (T) (object) float.PositiveInfinity;
                // Ordinary values are parsed with the invariant culture, matching the way they
                // were written.
                return (T) Convert.ChangeType(sval, typeof (T), CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                // Any conversion failure, including parse errors and overflow, is rethrown as
                // InvalidOperationException naming the value, key, item and target type.
                throw new InvalidOperationException(string.Format("Value {0} of Attribute {1} in Member {2} cannot be converted to {3}", sval, key, item, typeof(T).Name));
            }
        }
        /// <summary>
        /// Cache of closed generic SetAttribute methods, keyed by the attribute's TypeCode and
        /// filled by MakeMethod.
        /// </summary>
        private static Dictionary<TypeCode, MethodInfo> m_methods =new Dictionary<TypeCode, System.Reflection.MethodInfo>();
        static MethodInfo m_setattribte=null;
        /// <summary>
        /// Finds once, and then reuses, the public SetAttribute overload of IAttributed&lt;Prop&gt;
        /// whose first parameter is the untyped AttrID&lt;Prop&gt;; this is the open generic method
        /// that MakeMethod closes.
        /// </summary>
        private static MethodInfo GetSetAttribute()
        {
            if (m_setattribte == null)
            {
                m_setattribte = typeof(IAttributed<Prop>).GetMethods().First(
                    x =>
                    x.Name == "SetAttribute" &&
                    x.GetParameters()[0].ParameterType == typeof(AttrID<Prop>));
            }
            return m_setattribte;
        }

        /// <summary>
        /// generate a reflection method wrapper for an AttrID
        /// </summary>
        /// <param name="item">AttrID of item</param>
        /// <returns>setter methode for attributed of the typecode of the attrid</returns>
        private static MethodInfo MakeMethod(AttrID<Prop> item)
        {
            var tc = item.tc;
            switch (tc)
            {
                // Ids with type code DBNull are rejected before anything is cached.
                case TypeCode.DBNull:
                    throw new NotSupportedException("BitStreams are not supported");
            }
            MethodInfo found;
            // Entries are keyed by type code alone, so the method built for the first id of a
            // given code is returned for every later id with that code.
            if (m_methods.TryGetValue(tc, out found)) return found;
    
            return m_methods[tc] = GetSetAttribute().MakeGenericMethod(item.Type);
        }
        /// <summary>
        /// set an attribute that is named in a string
        /// </summary>
        /// <param name="target">target of operation</param>
        /// <param name="key">attribute name</param>
        /// <param name="value">value</param>
        /// <param name="ignoreUnknown">if true will ignore the request if target does not have an attribute of this name</param>
        public static void TrySetAttribute(this IAttributed target, string key,string value, bool ignoreUnknown = true)
        {
            try
            {
                // Looks up the id registered under this name; its IsValid flag tells whether the
                // name is known.
                var item = AttributeRegister<Prop>.KnownIDOf(key);
                if (!item.IsValid)
                {
                    // The NotSupportedException for unknown names is raised inside the try, so
                    // callers receive it wrapped as InvalidOperationException.
                    if (ignoreUnknown) return;
                    throw new NotSupportedException("unknown attribute " + key + "; unknown type");
                }
                var method = MakeMethod(item);

                // The string is converted to the id's type code with the invariant culture, so
                // "1.5" becomes the double 1.5 for a Double id, and is then passed with the id to
                // the generic SetAttribute on target.
                method.Invoke(target, new[] { item, Convert.ChangeType(value,item.tc,CultureInfo.InvariantCulture) });

            }
            catch (Exception e)
            {
                // Every failure, whether from lookup, conversion or the invoked setter, surfaces
                // as InvalidOperationException carrying the inner message.
                throw new InvalidOperationException("Value " + value + " of Attribute " + key + " cannot be converted. " + e.Message);
            }
        }
     }
}
