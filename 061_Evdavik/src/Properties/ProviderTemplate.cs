/*
 * Holds a set of named value templates and uses them to create, copy, serialize and access
 * property providers. Templates are stored in a case-insensitive dictionary and also in an array
 * indexed by IDType<Prop> slots, for lookups by id. AddTemplate, RemoveTemplate, ReplaceTemplate
 * and the static IDType<Prop>.Added event keep that array in step with the dictionary. New
 * providers come from ProviderType's parameterless constructor, get this template attached, and
 * are announced through ProviderCreated. Static helpers build templates from a CLR type's public
 * members and wrap arbitrary objects as providers.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using Evdavik.Collections;
using Evdavik.Compiler;
using Evdavik.Conversion;

namespace Evdavik.Properties
{
    /// <summary>This factory class can create concrete property provider instances from templates.
    /// On creation of a provider instance the provider defaults are copied from the PropertyValueTemplates,
    /// resp. from the Initialize method.
    /// </summary>
    [DebuggerDisplay("ProviderTemplate Name={Name} with {m_properties.Count} Properties")]
    public class ProviderTemplate : IStandardCasing, ICallMethod, IReadonlyTemplate, IPropertyProviderCreator
    {
        /// <summary>
        /// Is this same instance for a root template; a different value marks this as an accessor
        /// template that forwards attribute lookups to its source.
        /// </summary>
        private ProviderTemplate m_sourceTemplate;
        /// <summary>
        /// Holds one slot per IDType&lt;Prop&gt; index, or null where this template has no member
        /// of that name; kept in step by CUpdate.
        /// </summary>
        private PropertyValueTemplate[] m_commonProperties;

        public ProviderTemplate SourceTemplate
        {
            get { return m_sourceTemplate; }
            set { m_sourceTemplate = value; }
        }

        public event ProviderCreatedDelegate ProviderCreated;

        /// <summary>
        /// The keys ignore case, so "Width" and "width" are the same member; Add throws if a name
        /// is already present.
        /// </summary>
        protected readonly Dictionary<string, PropertyValueTemplate> m_properties =
            new Dictionary<string, PropertyValueTemplate>(StringComparer.OrdinalIgnoreCase);

        /// <summary>This Constructor specifies the type of the properties created by the template.
        /// This type must be derived from PropertyProvider.</summary>
        public ProviderTemplate(Type providerType)
        {
            // A new template starts as its own root, which is the condition Clone checks.
            SourceTemplate = this;
            // A null providerType is allowed; CreateProvider then returns null, as the adapter
            // templates in CreateAdapter rely on.
            if (providerType != null && !providerType.IsDerivedFrom(typeof(PropertyProvider)))
                throw new InvalidOperationException("providerType is not derived from PropertyProvider");
            ProviderType = providerType;
            // Runs after ProviderType is set but before any template is added, so every id slot
            // starts empty.
            CommonInitialize();
        }

        public ProviderTemplate(Type providerType, string name) : this(providerType)
        {
            this.Name = name;
        }

        /// <summary>
        /// Base templates have no storage template.
        /// </summary>
        public virtual PropertyStorageTemplate GetStorageTemplate()
        {
            return null;
        }

        protected virtual void AddTemplate(PropertyValueTemplate pvt)
        {
            // Dictionary first, then the id array, so CommonUpdate sees the new template.
            m_properties.Add(pvt.Name, pvt);
            CommonUpdate(pvt);
        }

        protected virtual void RemoveTemplate(string name)
        {
            // Removing an unknown name does nothing in the dictionary; CommonRemove clears the id
            // slot only if the name is registered.
            m_properties.Remove(name);
            CommonRemove(name);
        }

        protected virtual void ReplaceTemplate(PropertyValueTemplate pvt)
        {
            // Overwrites an existing entry or adds a new one, without the duplicate check that
            // AddTemplate has.
            m_properties[pvt.Name] = pvt;
            CommonUpdate(pvt);
        }

        public string Name { get; set; }

        public bool SaveReadOnly { get; set; }

        public Type ProviderType { get; }

        public virtual PropertyTemplate Clone()
        {
            // Only a root template may be cloned; an accessor template throws here.
            if (SourceTemplate != this)
                throw new InvalidOperationException("unintended use of ProviderTemplate.Clone ? you should only clone root-source-templates (not accessor-templates) in deep");
            // The clone is always a PropertyTemplate, unlocked, holding unlocked copies of each
            // value template.
            PropertyTemplate clone = new PropertyTemplate(ProviderType);
            clone.LockTemplate = false;
            clone.Name = "Clone of " + Name;
            foreach (PropertyValueTemplate t in GetTemplates())
            {
                PropertyValueTemplate copy = t.Clone();
                copy.LockAttributes = false;
                clone.AddValue(copy);
            }
            return clone;
        }

        public void Copy(PropertyProvider source, PropertyProvider dest, IEnumerable<IPropertyAccessor> items)
        {
            foreach (IPropertyAccessor item in items)
                item.CopyValue(source, dest);
        }

        /// <summary>
        /// Unlike the accessor overload, an unknown name throws through GetSafeTemplate.
        /// </summary>
        public void Copy(PropertyProvider source, PropertyProvider dest, IEnumerable<string> items)
        {
            foreach (string item in items)
                GetSafeTemplate(item).CopyValue(source, dest);
        }

        public static PropertyProvider CreateAdapter(object SourceObject)
        {
            return CreateAdapter(SourceObject, null);
        }

        public static PropertyProvider CreateAdapter(object SourceObject, IEnumerable<PropertyValueTemplate> AdditionalProperties)
        {
            // Members found here are XmlIgnore'd; they are used only to read values from the
            // object.
            PropertyTemplate classTemplate = ValuesFromClass(SourceObject.GetType(), false);
            // Mirrors each class member as a data template with the same name and type. With a
            // null provider type, the template stores its own values instead of reading the object
            // live.
            PropertyTemplate adapterTemplate = new PropertyTemplate((Type)null,
                classTemplate.GetTemplates().Select(pvt => PropertyDataTemplate.Create(pvt.Name, pvt.DataType)));
            adapterTemplate.Name = "From CreateAdapter";
            if (AdditionalProperties != null)
                adapterTemplate.AddValues(AdditionalProperties);
            // Called after the extra properties are added, so Initialize sees the complete member
            // set.
            adapterTemplate.Initialize();
            PropertyProvider adapter = new PropertyProvider();
            adapter.Template = adapterTemplate;
            foreach (PropertyValueTemplate t in adapter.Template.GetTemplates())
            {
                PropertyMemberTemplate member = classTemplate.GetTemplate(t.Name) as PropertyMemberTemplate;
                // Only storable, writable templates with a matching class member are filled. For
                // example, a public int field Count gives a data template "Count" set to the
                // object's Count at this moment. Additional properties keep their own values.
                if (t is IStorableProperty && member != null && t.Writeable)
                    t.set_Value(adapter, member.GetValue(SourceObject));
            }
            return adapter;
        }

        public virtual PropertyProvider CreateCopy(PropertyProvider Source)
        {
            // Created without default initialization, since the values are about to be copied
            // over.
            PropertyProvider copy = CreateProvider(false);
            ICopyFrom copyFrom = copy as ICopyFrom;
            // A provider that can copy itself takes over the whole job, and the per-template copy
            // below is skipped.
            if (copyFrom != null)
            {
                copyFrom.CopyFrom(Source);
                return copy;
            }
            // Matches by name: members that are missing in the source template, or read-only here,
            // keep the values from CreateProvider(false).
            foreach (PropertyValueTemplate t in GetTemplates())
            {
                PropertyValueTemplate sourceTemplate = Source.Template.GetTemplate(t.Name);
                if (sourceTemplate != null && t.Writeable)
                    t.set_Value(copy, sourceTemplate.get_Value(Source));
            }
            return copy;
        }

        /// <summary>
        /// Calls are removed by the compiler unless DEBUG is defined.
        /// </summary>
        [Conditional("DEBUG")]
        public static void ReportCopy(string copyType, object source, object target)
        {
            ICopyFrom copyFrom = target as ICopyFrom;
            bool canFastCopy = copyFrom != null && copyFrom.CanFastCopy(source.GetType());
            bool typeDiffers = target.GetType() != source.GetType();
        }

        protected virtual PropertyProvider CreateProvider()
        {
            // Templates without a provider type, such as adapter templates, cannot create
            // instances.
            if (ProviderType == null)
                return null;
            if (!typeof(PropertyProvider).IsAssignableFrom(ProviderType))
                throw new InvalidProgramException("ProviderType " + ProviderType.FullName + " not based on PropertyProvider");
            // Type.EmptyTypes with GetConstructor finds only a public parameterless instance
            // constructor.
            ConstructorInfo ctor = ProviderType.GetConstructor(Type.EmptyTypes);
            if (ctor == null)
                throw new InvalidProgramException("ProviderType " + ProviderType.FullName + " has no parameterless public constructor");
            return (PropertyProvider)ctor.Invoke(new object[0]);
        }

        public virtual PropertyProvider CreateProvider(bool bInitializeDefault)
        {
            PropertyProvider provider = CreateProvider();
            if (provider == null)
                return null;
            // InitializeDefault is assigned before Template, so the flag is already set when the
            // template is attached.
            provider.InitializeDefault = bInitializeDefault;
            provider.Template = this;
            // Handlers receive the provider with its template already attached.
            ProviderCreated?.Invoke(this, provider);
            return provider;
        }

        public void FromXML(PropertyProvider obj, XMLUniqueNodeList xml)
        {
            // A null or empty node list leaves the provider unchanged.
            if (xml?.Count > 0)
            {
                foreach (PropertyValueTemplate t in GetTemplates())
                {
                    // Read-only templates are never read back from XML.
                    if (t.Writeable)
                    {
                        try
                        {
                            t.FromXML(obj, xml);
                        }
                        catch (Exception ex)
                        {
                            // The failing template's name is put in front of the original message,
                            // so the member can be identified.
                            throw new InvalidOperationException(string.Format("Fehler beim Lesen des terms {0}\r\n{1}", t.Name, ex.Message));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the name as stored, which can differ from the key only in case, for example
        /// "width" → "Width". Throws if the name is unknown.
        /// </summary>
        public string CorrectCasing(string key)
        {
            return GetSafeTemplate(key).Name;
        }

        public CompiledMemberType MemberType(string key)
        {
            return GetSafeTemplate(key).CompiledMemberType();
        }

        public virtual void Initialize()
        {
        }

        IReadonlyTemplate IReadonlyTemplate.SourceTemplate => SourceTemplate;

        /// <summary>
        /// Order follows the dictionary, not the id indices.
        /// </summary>
        public IEnumerable<PropertyValueTemplate> GetTemplates()
        {
            return m_properties.Values;
        }

        public bool HasTemplate(string key)
        {
            return m_properties.ContainsKey(key);
        }

        public PropertyValueTemplate GetTemplate(string key)
        {
            PropertyValueTemplate pvt;
            if (m_properties.TryGetValue(key, out pvt))
                return pvt;
            return null;
        }

        public PropertyValueTemplate GetSafeTemplate(string key)
        {
            PropertyValueTemplate pvt;
            if (!m_properties.TryGetValue(key, out pvt))
                throw new InvalidProgramException("Template member " + key + " not found  in " + Name);
            return pvt;
        }

        IReadonlyAttributed<Prop> IReadonlyTemplate.GetAttributes(string key)
        {
            // Accessor templates return their root's attributes, so attributes are kept only once.
            if (SourceTemplate != null && SourceTemplate != this)
                return ((IReadonlyTemplate)SourceTemplate).GetAttributes(key);
            PropertyValueTemplate pvt;
            if (!m_properties.TryGetValue(key, out pvt))
                return null;
            return pvt;
        }

        /// <summary>
        /// Returns null for an unknown key; the Safe variants below turn that into an exception.
        /// </summary>
        public virtual IPropertyAccessor AccessorOf(string key)
        {
            PropertyValueTemplate pvt;
            if (!m_properties.TryGetValue(key, out pvt))
                return null;
            return pvt.GetAccessor();
        }

        public virtual IPropertyAccessor<T> AccessorOf<T>(string key)
        {
            PropertyValueTemplate pvt;
            if (!m_properties.TryGetValue(key, out pvt))
                return null;
            return pvt.GetAccessor<T>();
        }

        public IPropertyAccessor SafeAccessorOf(string key)
        {
            return AccessorOf(key) ?? throw new InvalidProgramException("Member " + key + " not found in " + Name);
        }

        public IPropertyAccessor<T> SafeAccessorOf<T>(string key)
        {
            return AccessorOf<T>(key) ?? throw new InvalidProgramException("Member " + key + " not found in " + Name);
        }

        /// <summary>
        /// Two separate failures are reported: an unknown member, and a member that exists but
        /// cannot be written.
        /// </summary>
        public IPropertyAccessor SafeWriteableAccessorOf(string key)
        {
            IPropertyAccessor accessor = AccessorOf(key);
            if (accessor == null)
                throw new InvalidProgramException("Member " + key + " not found in " + Name);
            if (!accessor.Writeable)
                throw new InvalidProgramException("Member " + key + " not writeable in " + Name);
            return accessor;
        }

        public IPropertyAccessor<T> SafeWriteableAccessorOf<T>(string key)
        {
            IPropertyAccessor<T> accessor = AccessorOf<T>(key);
            if (accessor == null)
                throw new InvalidProgramException("Member " + key + " not found in " + Name);
            if (!accessor.Writeable)
                throw new InvalidProgramException("Member " + key + " not writeable in " + Name);
            return accessor;
        }

        /// <summary>
        /// The id overloads index the array directly; MyDict_Added enlarges it for each index that
        /// is registered after construction.
        /// </summary>
        public bool HasTemplate(IDType<Prop> key)
        {
            return m_commonProperties[key.Index] != null;
        }

        public PropertyValueTemplate GetTemplate(IDType<Prop> key)
        {
            return m_commonProperties[key.Index];
        }

        public PropertyValueTemplate GetSafeTemplate(IDType<Prop> key)
        {
            return m_commonProperties[key.Index] ?? throw new InvalidProgramException(string.Format("Template member {0} not found  in {1}", key, Name));
        }

        IReadonlyAttributed<Prop> IReadonlyTemplate.GetAttributes(IDType<Prop> key)
        {
            if (SourceTemplate != null && SourceTemplate != this)
                return ((IReadonlyTemplate)SourceTemplate).GetAttributes(key);
            return m_commonProperties[key.Index];
        }

        public virtual IPropertyAccessor AccessorOf(IDType<Prop> key)
        {
            return m_commonProperties[key.Index]?.GetAccessor();
        }

        public virtual IPropertyAccessor<T> AccessorOf<T>(IDType<Prop> key)
        {
            return m_commonProperties[key.Index]?.GetAccessor<T>();
        }

        public IPropertyAccessor SafeAccessorOf(IDType<Prop> key)
        {
            return AccessorOf(key) ?? throw new InvalidProgramException(string.Format("Member {0} not found in {1}", key, Name));
        }

        public IPropertyAccessor<T> SafeAccessorOf<T>(IDType<Prop> key)
        {
            return AccessorOf<T>(key) ?? throw new InvalidProgramException(string.Format("Member {0} not found in {1}", key, Name));
        }

        public IPropertyAccessor SafeWriteableAccessorOf(IDType<Prop> key)
        {
            IPropertyAccessor accessor = AccessorOf(key);
            if (accessor == null)
                throw new InvalidProgramException(string.Format("Member {0} not found in {1}", key, Name));
            if (!accessor.Writeable)
                throw new InvalidProgramException(string.Format("Member {0} not writeable in {1}", key, Name));
            return accessor;
        }

        public IPropertyAccessor<T> SafeWriteableAccessorOf<T>(IDType<Prop> key)
        {
            IPropertyAccessor<T> accessor = AccessorOf<T>(key);
            if (accessor == null)
                throw new InvalidProgramException(string.Format("Member {0} not found in {1}", key, Name));
            if (!accessor.Writeable)
                throw new InvalidProgramException(string.Format("Member {0} not writeable in {1}", key, Name));
            return accessor;
        }

        public void ToXML(PropertyProvider obj, XMLUniqueNodeList xml)
        {
            // Defaults are always written; read-only members are written only if SaveReadOnly is
            // set.
            ToXML(obj, xml, SavingOptions.SaveDefault | (SaveReadOnly ? SavingOptions.SaveReadOnly : SavingOptions.None));
        }

        public void ToXML(PropertyProvider obj, XMLUniqueNodeList xml, SavingOptions options)
        {
            // One document is passed to every template's ToXML call.
            XmlDocument doc = new XmlDocument();
            foreach (PropertyValueTemplate t in GetTemplates())
            {
                // Writable members are always eligible; read-only ones only with SaveReadOnly.
                if (t.Writeable || options.HasFlag(SavingOptions.SaveReadOnly))
                {
                    if (!options.HasFlag(SavingOptions.SaveDefault))
                    {
                        // Without SaveDefault, only double-typed accessors whose value is exactly
                        // 0 are skipped. Members of any other type are written whatever their
                        // value.
                        IPropertyAccessor<double> numeric = t.GetAccessor() as IPropertyAccessor<double>;
                        if (numeric != null && numeric[obj] == 0d)
                            continue;
                    }
                    t.ToXML(obj, doc, xml);
                }
            }
        }

        /// <summary>
        /// Only members of primitive, string or DateTime type are mirrored. decimal, enums and
        /// nullables are not primitive, so they are left out.
        /// </summary>
        public static PropertyTemplate ValuesFromClass(Type obj, bool IncludeMembersInXmlSerialization)
        {
            object[] attributes;
            PropertyTemplate template = new PropertyTemplate(obj);
            foreach (FieldInfo field in obj.GetFields(BindingFlags.Public | BindingFlags.Instance))
            {
                // Members marked XmlAnyElement are excluded.
                if (field.GetCustomAttributes(typeof(XmlAnyElementAttribute), true).Length == 0
                    && (field.FieldType.IsPrimitive || field.FieldType == typeof(string) || field.FieldType == typeof(DateTime))
                    && !field.IsSpecialName)
                {
                    string elementName = null;
                    attributes = field.GetCustomAttributes(typeof(XmlElementAttribute), true);
                    // The first XmlElementAttribute, if there is one, supplies the element name;
                    // otherwise it stays null.
                    if (attributes.Length != 0)
                        elementName = ((XmlElementAttribute)attributes[0]).ElementName;
                    // The generic template type is closed over the declaring type and the member
                    // type, for example PropertyFieldTemplate<Foo,int> for an int field of Foo.
                    PropertyFieldTemplate fieldTemplate = (PropertyFieldTemplate)Activator.CreateInstance(
                        typeof(PropertyFieldTemplate<,>).MakeGenericType(obj, field.FieldType),
                        new object[] { field, elementName });
                    fieldTemplate.XmlIgnore = !IncludeMembersInXmlSerialization;
                    template.AddValue(fieldTemplate);
                }
            }
            foreach (PropertyInfo prop in obj.GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                // Indexers are excluded because they need arguments.
                if (prop.GetCustomAttributes(typeof(XmlAnyElementAttribute), true).Length == 0
                    && prop.GetIndexParameters().Length == 0
                    && (prop.PropertyType.IsPrimitive || prop.PropertyType == typeof(string) || prop.PropertyType == typeof(DateTime))
                    && !prop.IsSpecialName)
                {
                    string elementName = null;
                    attributes = prop.GetCustomAttributes(typeof(XmlElementAttribute), true);
                    if (attributes.Length != 0)
                        elementName = ((XmlElementAttribute)attributes[0]).ElementName;
                    PropertyValueTemplate propTemplate = (PropertyValueTemplate)Activator.CreateInstance(
                        typeof(PropertyPropertyTemplate<,>).MakeGenericType(obj, prop.PropertyType),
                        new object[] { prop, elementName });
                    attributes = prop.GetCustomAttributes(typeof(XmlIgnoreAttribute), true);
                    // An explicit XmlIgnoreAttribute keeps a property out of XML even when
                    // IncludeMembersInXmlSerialization is true.
                    propTemplate.XmlIgnore = !IncludeMembersInXmlSerialization || attributes.Length != 0;
                    template.AddValue(propTemplate);
                }
            }
            foreach (MethodInfo method in obj.GetMethods(BindingFlags.Public | BindingFlags.Instance))
            {
                // Only parameterless methods count, so Equals is excluded by its parameter.
                // GetType is excluded by its Type return.
                if (method.GetParameters().Length == 0 && method.Name != "ToString" && method.Name != "GetHashCode")
                {
                    if (method.ReturnType.IsPrimitive || method.ReturnType == typeof(string) || method.ReturnType == typeof(DateTime))
                    {
                        // Property getters are special-name methods, so they are not added a
                        // second time as method templates.
                        if (!method.IsSpecialName && method.ReturnType.Name != "Void")
                        {
                            PropertyMethodTemplate methodTemplate = (PropertyMethodTemplate)Activator.CreateInstance(
                                typeof(PropertyMethodTemplate<,>).MakeGenericType(obj, method.ReturnType),
                                new object[] { method });
                            methodTemplate.XmlIgnore = !IncludeMembersInXmlSerialization;
                            template.AddValue(methodTemplate);
                        }
                    }
                }
            }
            return template;
        }

        /// <summary>
        /// Both accessors throw for an unknown key, through SafeAccessorOf.
        /// </summary>
        public object this[PropertyProvider obj, string key]
        {
            get { return SafeAccessorOf(key).get_Value(obj); }
            set { SafeAccessorOf(key).set_Value(obj, value); }
        }

        public T GetValue<T>(PropertyProvider obj, string key)
        {
            return SafeAccessorOf<T>(key)[obj];
        }

        public void SetValue<T>(PropertyProvider obj, string key, T value)
        {
            SafeAccessorOf<T>(key)[obj] = value;
        }

        protected virtual void CommonInitialize()
        {
            // Subscribes to the static registry, so names registered after this template was built
            // still get a slot.
            IDType<Prop>.Added += MyDict_Added;
            // One entry for each name currently registered. At construction time the dictionary is
            // still empty, so every entry is null.
            m_commonProperties = IDType<Prop>.GetNames().Select(x => GetTemplate(x)).ToArray();
        }

        protected virtual void CUpdate(int index, PropertyValueTemplate pvt)
        {
            // Also stamps the template with its id; a null pvt clears the slot without stamping
            // anything.
            IPosition position = pvt;
            if (position != null)
                position.ID = new IDType<Prop>(index);
            m_commonProperties[index] = pvt;
        }

        private void CommonUpdate(PropertyValueTemplate pvt)
        {
            // A negative index means the name has no registered id, so the template can be reached
            // only by name.
            int index = IDType<Prop>.TryGet(pvt.Name);
            if (index >= 0)
                CUpdate(index, pvt);
        }

        private void CommonRemove(string name)
        {
            int index = IDType<Prop>.TryGet(name);
            if (index >= 0)
                CUpdate(index, null);
        }

        private void MyDict_Added(AddedIDHandlerArguments<string> args)
        {
            // The array is grown first, so the new index fits. The slot then gets this template's
            // member of that name, or null.
            EnsureIndex(args.Index);
            CUpdate(args.Index, GetTemplate(args.Item));
        }

        protected virtual void EnsureIndex(int index)
        {
            // Example: with length 4 and index 6, a new array of length 7 is made, entries 0–3 are
            // copied, and slots 4–6 start null.
            if (index >= m_commonProperties.Length)
            {
                PropertyValueTemplate[] enlarged = new PropertyValueTemplate[index + 1];
                Array.Copy(m_commonProperties, enlarged, m_commonProperties.Length);
                m_commonProperties = enlarged;
            }
        }

        public delegate void ProviderCreatedDelegate(ProviderTemplate sender, PropertyProvider created);

        [Flags]
        public enum SavingOptions
        {
            None = 0,
            SaveReadOnly = 1,
            SaveDefault = 2,
            /// <summary>
            /// Default has the same value as SaveReadOnly | SaveDefault, which means write
            /// everything.
            /// </summary>
            Default = 3,
            // names used by PropertyProvider.XmlElements
            all = SaveReadOnly | SaveDefault,
            /// <summary>
            /// Keeps defaults but leaves out read-only members.
            /// </summary>
            nowriteables = SaveDefault,
        }
    }
}
