/*
 * Builds a property template by reflecting over a provider type. Each public instance field,
 * property and parameterless method whose type is primitive, string or DateTime becomes a property
 * value. The constructor first scans the provider's assembly for exported types in the provider's
 * namespace and files them by name prefix, so a type named ACC_<member> can supply the accessor
 * for that member; members without one fall back to GenericTemplate. Accessors are memoized per
 * name in m_createdAccessors, and m_commonAccessors mirrors them in an array indexed by
 * IDType<Prop>, so lookups by ID skip the dictionary.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

using System.Xml.Serialization;
using Evdavik.Conversion;

namespace Evdavik.Properties
{
   public class ClassBasedTemplate : PropertyTemplate
   {
      /// <summary>
      /// Prefixed exported types, keyed by name with the prefix removed (ACC_Price is stored as
      /// Price); all four caches ignore case on lookup.
      /// </summary>
      protected readonly Dictionary<string, Type> m_cacheAccessors = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
      protected readonly Dictionary<string, Type> m_cacheCaches = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
      protected readonly Dictionary<string, Type> m_cacheGroupLock = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
      /// <summary>
      /// Exported types with none of the known prefixes, stored under their own simple name.
      /// </summary>
      protected readonly Dictionary<string, Type> m_cacheRest = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);

      /// <summary>
      /// Accessors already built, by member name, ignoring case. They come from
      /// Singletons.CreateAccessors, from CreateAccessor and from ValuesFromClass for plain
      /// properties. An entry here wins over any ACC_ type or generic fallback.
      /// </summary>
      protected readonly Dictionary<string, IPropertyAccessor> m_createdAccessors = new Dictionary<string, IPropertyAccessor>(StringComparer.OrdinalIgnoreCase);
      /// <summary>
      /// One slot per IDType&lt;Prop&gt; index. AccessorOf(IDType&lt;Prop&gt;) reads it directly,
      /// and CUpdate, CommonInitialize and EnsureIndex keep it in step.
      /// </summary>
      private IPropertyAccessor[] m_commonAccessors;

      /// <summary>
      /// bReadonly picks read-only field and property templates for members that get no accessor
      /// class; bCacheAccessors makes every member try CreateAccessor first. The type scan must
      /// finish before ValuesFromClass looks up ACC_ types, and the common array is built last so
      /// it can reuse accessors registered for the members.
      /// </summary>
      public ClassBasedTemplate(Type TargetType, bool bReadonly = false, bool bCacheAccessors = false) : base(TargetType)
      {
         if (TargetType == null)
            throw new ArgumentNullException("TargetType");
         Name = "Class Based from " + TargetType.FullName;
         CacheAccessors();
         ValuesFromClass(bReadonly, bCacheAccessors);
         // One entry per name from IDType<Prop>.GetNames(), each resolved through CreateAccessor,
         // so names that are not members of the provider still fall through to an ACC_ type or
         // GenericTemplate.Create.
         m_commonAccessors = IDType<Prop>.GetNames().Select(x => AccessorOf(x)).ToArray();
      }

      /// <summary>
      /// GetExportedTypes also returns nested public types, which share their declaring type's
      /// namespace. A type with a known prefix that lacks the matching interface is dropped rather
      /// than filed under m_cacheRest. Dictionary.Add throws ArgumentException when two types map
      /// to the same key, and because keys ignore case, ACC_Price and ACC_price collide.
      /// </summary>
      protected void CacheAccessors()
      {
         string strAssemblyNamespace = ProviderType.Namespace;
         foreach (Type t in ProviderType.Assembly.GetExportedTypes())
         {
            if (t.Namespace != strAssemblyNamespace)
               continue;
            if (t.Name.StartsWith("ACC_"))
            {
               if (typeof(IPropertyAccessor).IsBaseOf(t))
                  m_cacheAccessors.Add(t.Name.Substring("ACC_".Length), t);
            }
            else if (t.Name.StartsWith("GroupLock_"))
            {
               if (typeof(ILockable).IsBaseOf(t))
                  m_cacheGroupLock.Add(t.Name.Substring("GroupLock_".Length), t);
            }
            else if (t.Name.StartsWith("Cache_"))
            {
               if (typeof(ICache).IsBaseOf(t))
                  m_cacheCaches.Add(t.Name.Substring("Cache_".Length), t);
            }
            else
               m_cacheRest.Add(t.Name, t);
         }

         // A type named Singletons with a public static CreateAccessors method pre-seeds
         // m_createdAccessors. Its result is cast to IEnumerable<IPropertyAccessor>, so another
         // return type throws InvalidCastException, and two accessors with the same Name throw on
         // Add.
         Type tSingletons;
         if (m_cacheRest.TryGetValue("Singletons", out tSingletons))
         {
            MethodInfo miSingletons = tSingletons.GetMethod("CreateAccessors", BindingFlags.Static | BindingFlags.Public);
            if (miSingletons != null)
               foreach (IPropertyAccessor a in (IEnumerable<IPropertyAccessor>)miSingletons.Invoke(null, null))
                  m_createdAccessors.Add(a.Name, a);
         }
      }

      /// <summary>
      /// GetConstructor(Type.EmptyTypes) finds only a public parameterless instance constructor;
      /// the empty Type array passed to Invoke serves as the empty argument list.
      /// </summary>
      protected T SafeConstructor<T>()
      {
         ConstructorInfo ci = typeof(T).GetConstructor(Type.EmptyTypes);
         if (ci == null)
            throw new InvalidOperationException("No default public constructor in " + typeof(T).FullName);
         return (T)ci.Invoke(Type.EmptyTypes);
      }

      /// <summary>
      /// Non-generic counterpart used by the Create methods and CreateAccessor; the caller casts
      /// the result.
      /// </summary>
      protected object SafeConstruct(Type t)
      {
         ConstructorInfo ci = t.GetConstructor(Type.EmptyTypes);
         if (ci == null)
            throw new InvalidOperationException("No default public constructor in " + t.FullName);
         return ci.Invoke(Type.EmptyTypes);
      }

      /// <summary>
      /// Each call constructs a new instance of the Cache_ type for the member. Null means no such
      /// type was filed; a type without a public parameterless constructor throws.
      /// </summary>
      public ICache CreateCache(string membername)
      {
         Type t = FindCache(membername);
         if (t != null)
            return (ICache)SafeConstruct(t);
         return null;
      }

      /// <summary>
      /// The name is the type's own simple name, since unprefixed types are stored unchanged.
      /// </summary>
      public object CreateRest(string membername)
      {
         Type t = FindRest(membername);
         if (t != null)
            return SafeConstruct(t);
         return null;
      }

      /// <summary>
      /// Same as CreateCache for a GroupLock_ type; the ILockable check was already made when the
      /// type was filed.
      /// </summary>
      public ILockable CreateGroupLock(string membername)
      {
         Type t = FindGroupLock(membername);
         if (t != null)
            return (ILockable)SafeConstruct(t);
         return null;
      }

      /// <summary>
      /// The Find methods return null rather than throwing for unknown names, and match names
      /// without regard to case through the dictionaries' comparer.
      /// </summary>
      protected Type FindAccessor(string membername)
      {
         Type t;
         if (m_cacheAccessors.TryGetValue(membername, out t) == false)
            return null;
         return t;
      }

      /// <summary>
      /// Resolution order: an accessor already in m_createdAccessors, then a new instance of the
      /// ACC_ type for the name, then GenericTemplate.Create. The fallback gets the MemberInfo when
      /// the caller has one, as ValuesFromClass does for methods, or else the bare name. Whatever
      /// results is stored under the name, so later calls for that name in any letter case return
      /// the same object.
      /// </summary>
      protected IPropertyAccessor CreateAccessor(string membername, MemberInfo info = null)
      {
         IPropertyAccessor accessor;
         if (m_createdAccessors.TryGetValue(membername, out accessor) == true)
            return accessor;

         Type t = FindAccessor(membername);
         if (t == null)
         {
            if (info != null)
               accessor = GenericTemplate.Create(ProviderType, info);
            else
               accessor = GenericTemplate.Create(ProviderType, membername);
         }
         else
         {
            if (t.GetConstructor(Type.EmptyTypes) == null)
               throw new InvalidOperationException("no public constructor of type " + t.FullName);
            accessor = (IPropertyAccessor)SafeConstruct(t);
         }

         m_createdAccessors[membername] = accessor;
         return accessor;
      }

      protected Type FindCache(string membername)
      {
         Type t;
         if (m_cacheCaches.TryGetValue(membername, out t) == false)
            return null;
         return t;
      }

      public Type FindRest(string membername)
      {
         Type t;
         if (m_cacheRest.TryGetValue(membername, out t) == false)
            return null;
         return t;
      }

      protected Type FindGroupLock(string membername)
      {
         Type t;
         if (m_cacheGroupLock.TryGetValue(membername, out t) == false)
            return null;
         return t;
      }

      /// <summary>
      /// Drops members whose declaring type is exactly PropertyProvider or object, and any member
      /// carrying XmlAnyElement, inherited attributes included. Members inherited from other base
      /// classes pass.
      /// </summary>
      protected bool ValidMember(MemberInfo m)
      {
         if (m.DeclaringType == typeof(PropertyProvider))
            return false;
         if (m.DeclaringType == typeof(object))
            return false;
         return m.GetCustomAttributes(typeof(XmlAnyElementAttribute), true).Length == 0;
      }

      /// <summary>
      /// Adds values in three passes: fields, then properties, then methods, so a field claims a
      /// name before a property or method can. Only primitive, string and DateTime members are
      /// taken; decimal or nullable types are skipped because they are not primitive. With
      /// bFindAccessorClass each member first goes through CreateAccessor and is wrapped in a
      /// PropertyAccessorTemplate. Otherwise, or when that gives null, a template reading the
      /// member directly is used.
      /// </summary>
      protected void ValuesFromClass(bool bReadonly, bool bFindAccessorClass)
      {
         // Resolves the most derived public ToString and GetHashCode, so the method pass skips
         // overrides on the provider that ValidMember would let through.
         MethodInfo miToString = ProviderType.GetMethod("ToString", Type.EmptyTypes);
         MethodInfo miGetHashCode = ProviderType.GetMethod("GetHashCode", Type.EmptyTypes);

         foreach (FieldInfo fi in ProviderType.GetFields(BindingFlags.Instance | BindingFlags.Public))
         {
            if (ValidMember(fi) == false)
               continue;
            if (fi.IsSpecialName == true)
               continue;
            if (fi.FieldType.IsPrimitive == false && fi.FieldType != typeof(string) && fi.FieldType != typeof(DateTime))
               continue;     // can not handle this type of member
            PropertyValueTemplate pvt = null;

            // The first XmlElementAttribute supplies the element name; without one strElementName
            // stays null.
            string strElementName = ((XmlElementAttribute)fi.GetCustomAttributes(typeof(XmlElementAttribute), true).FirstOrDefault())?.ElementName;
            if (bFindAccessorClass)
            {
               // For fields the writable flag passed to the accessor template is always true;
               // bReadonly only affects the fallback templates.
               IPropertyAccessor a = CreateAccessor(fi.Name);
               if (a != null)
                  pvt = PropertyAccessorTemplate.Create(fi.Name, a, fi.FieldType, true, strElementName);
            }
            if (pvt == null)
               pvt = bReadonly == false ? new PropertyFieldTemplate(fi, strElementName) : new PropertyReadonlyFieldTemplate(fi, strElementName);
            pvt.XmlIgnore = fi.GetCustomAttributes(typeof(XmlIgnoreAttribute), true).Any();
            AddValue(pvt);
         }

         foreach (PropertyInfo pi in ProviderType.GetProperties(BindingFlags.Instance | BindingFlags.Public))
         {
            if (ValidMember(pi) == false)
               continue;
            if (pi.PropertyType.IsPrimitive == false && pi.PropertyType != typeof(string) && pi.PropertyType != typeof(DateTime))
               continue;     // can not handle this type of member
            if (pi.IsSpecialName == true)
               continue;
            // Indexers need arguments and cannot be read as a single value.
            if (pi.GetIndexParameters().Length != 0)
               continue;
            // names count case-insensitively: of two properties differing only in case (Jahresabschluss Stichtag/stichtag) the first one stands
            if (m_properties.ContainsKey(pi.Name))
               continue;
            string strElementName = ((XmlElementAttribute)pi.GetCustomAttributes(typeof(XmlElementAttribute), true).FirstOrDefault())?.ElementName;

            PropertyValueTemplate pvt = null;
            if (bFindAccessorClass)
            {
               IPropertyAccessor a = CreateAccessor(pi.Name);
               if (a != null)
                  pvt = PropertyAccessorTemplate.Create(pi.Name, a, pi.PropertyType, pi.CanWrite, strElementName);
            }
            if (pvt == null)
            {
               pvt = bReadonly == false ? new PropertyPropertyTemplate(pi, strElementName) : new PropertyReadonlyPropertyTemplate(pi, strElementName);
               // Plain property templates are cast to IPropertyAccessor and registered, so
               // AccessorOf and the common array find them instead of building a generic accessor.
               m_createdAccessors.Add(pi.Name, (IPropertyAccessor)pvt);
            }
            pvt.XmlIgnore = pi.GetCustomAttributes(typeof(XmlIgnoreAttribute), true).Any();
            AddValue(pvt);
         }

         // Parameterless public methods with a primitive, string or DateTime result become values.
         // bReadonly does not apply here, and no element name or XmlIgnore is read from methods.
         foreach (MethodInfo mi in ProviderType.GetMethods(BindingFlags.Instance | BindingFlags.Public))
         {
            if (mi == miToString || mi == miGetHashCode)
               continue;
            Type tRet = mi.ReturnType;
            if (ValidMember(mi) == false)
               continue;
            if (tRet.IsPrimitive == false && tRet != typeof(string) && tRet != typeof(DateTime))
               continue;     // can not handle this type of member
            if (mi.IsSpecialName == true)
               continue;
            if (tRet == typeof(void))
               continue;
            if (mi.GetParameters().Length != 0)
               continue;
            PropertyValueTemplate pvt = null;

            // A name already in use goes to the method only when the method is inherited from a
            // base class of the provider; IsSubclassOf is false for the type itself. The earlier
            // entry is then removed from m_properties and the method takes its place; otherwise
            // the method is skipped.
            if (m_properties.ContainsKey(mi.Name))
            {
               if (ProviderType.IsSubclassOf(mi.DeclaringType) == true)
                  m_properties.Remove(mi.Name);
               else
                  continue;
            }

            if (bFindAccessorClass)
            {
               // The MemberInfo is passed so the generic fallback can be built from the method
               // itself; the accessor template is marked not writable and gets no element name.
               IPropertyAccessor a = CreateAccessor(mi.Name, mi);
               if (a != null)
                  pvt = PropertyAccessorTemplate.Create(mi.Name, a, tRet, false, null);
            }
            if (pvt == null)
               pvt = new PropertyMethodTemplate(mi);
            AddValue(pvt);
         }
      }

      /// <summary>
      /// Resolves by name through CreateAccessor, so a name not seen before creates and caches an
      /// accessor.
      /// </summary>
      public override IPropertyAccessor AccessorOf(string key)
      {
         return CreateAccessor(key, null);
      }

      /// <summary>
      /// Throws InvalidProgramException when the accessor exists but is not typed for T, for
      /// example a double member asked for with AccessorOf&lt;int&gt;. It returns null only when no
      /// accessor could be made.
      /// </summary>
      public override IPropertyAccessor<T> AccessorOf<T>(string key)
      {
         IPropertyAccessor a = CreateAccessor(key);
         if (a != null)
         {
            IPropertyAccessor<T> re = a as IPropertyAccessor<T>;
            if (a is IPropertyAccessor<T> == false)
               throw new InvalidProgramException("Member " + key + " is not of Type " + typeof(T).Name);
            return re;
         }
         return null;
      }

      /// <summary>
      /// Plain array lookup: an index past the end throws IndexOutOfRangeException, and an unset
      /// slot returns null.
      /// </summary>
      public override IPropertyAccessor AccessorOf(IDType<Prop> key)
      {
         return m_commonAccessors[key.Index];
      }

      /// <summary>
      /// The cast throws InvalidCastException on a type mismatch, not the message that
      /// AccessorOf&lt;T&gt;(string) gives.
      /// </summary>
      public override IPropertyAccessor<T> AccessorOf<T>(IDType<Prop> key)
      {
         return (IPropertyAccessor<T>)m_commonAccessors[key.Index];
      }

      /// <summary>
      /// A null template clears the slot. Otherwise the accessor for the template's name is stamped
      /// with the ID of this index and stored there, after the base update has run.
      /// </summary>
      protected override void CUpdate(int index, PropertyValueTemplate template)
      {
         base.CUpdate(index, template);
         if (template == null)
            m_commonAccessors[index] = null;
         else
         {
            var pa = this.AccessorOf(template.Name);
            pa.ID = new IDType<Prop>(index);
            m_commonAccessors[index] = pa;
         }
      }

      /// <summary>
      /// Resets the array to one null slot per name known to IDType&lt;Prop&gt;.
      /// </summary>
      protected override void CommonInitialize()
      {
         base.CommonInitialize();
         m_commonAccessors = IDType<Prop>.GetNames().Select(x => (IPropertyAccessor)null).ToArray();

      }
      /// <summary>
      /// Grows the array to exactly index + 1, keeping existing entries: length 4 and index 6 give
      /// length 7, with slots 4 to 6 null.
      /// </summary>
      protected override void EnsureIndex(int index)
      {
         base.EnsureIndex(index);
         if (index >= m_commonAccessors.Length)
         {
            IPropertyAccessor[] newvalues = new IPropertyAccessor[index + 1];
            Array.Copy(m_commonAccessors, newvalues, m_commonAccessors.Length);
            m_commonAccessors = newvalues;
         }
      }
   }

}
