/*
 * Abstract base for a named, typed property whose values live in PropertyProvider objects and are
 * read and written through get_Value and set_Value, which subclasses supply. It keeps a lazily
 * created attribute collection, a default value coerced to DataType and two flag bits, and it
 * raises AttributeChanged after each SetAttribute. FromXML and ToXML move one value between a
 * provider and the child node named XmlName, using text for value types and strings and a cached
 * XmlSerializer for other types. GetAccessor<T> returns the accessor itself when it already has
 * the typed interface, and otherwise wraps the template in a reflection-built
 * OptimisticPropertyAccessor<T>.
 */
using Evdavik.Algebra;
using Evdavik.Algebra.Attributes;
using Evdavik.Algebra.Collections;
using Evdavik.Collections;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;
using Evdavik.Conversion;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;

namespace Evdavik.Properties
{
    [DebuggerDisplay("{Name}; {DataType} Writeable:{Writeable}")]
    public abstract class PropertyValueTemplate : IPropertyAccessor, ICodeGenerator, IAttributed<Prop>, IAttributed
    {
        #region fields
        /// <summary>
        /// Null until the first SetAttribute or CopyAttributesFrom; readers treat null as no
        /// attributes at all.
        /// </summary>
        protected AttributeExtendedCollection<Prop, string> m_attributes; // attributes of this property, eg unit, symbols, tags,...
        /// <summary>
        /// Backing field of DefaultValue; it stays null until the setter runs, and only the setter
        /// converts the value to DataType.
        /// </summary>
        protected object m_defaultvalue;
        protected readonly String m_name; // Name of the Property
        /// <summary>
        /// Bit set of Flags, read and written by XmlIgnore and LockAttributes.
        /// </summary>
        Flags m_flags;
        #endregion

        #region constructors
        /// <summary>
        /// Starts as IDType&lt;Prop&gt;.Empty; OptimisticPropertyAccessor forwards reads of it but
        /// refuses writes.
        /// </summary>
        public IDType<Prop> ID { get; set; } = IDType<Prop>.Empty;

        protected PropertyValueTemplate(string name, string xmlname = null)
        {
            m_name = name;
            // The xml name is stored only when it differs from name, because XmlName otherwise
            // falls back to m_name: ("Speed", "speed") stores "speed", while ("Speed", "Speed")
            // stores nothing.
            if (!string.IsNullOrEmpty(xmlname) && name != xmlname)
                this.SetAttribute(AccessorAttributes.XmlNameAttr, xmlname);
        }
        #endregion

        #region functions
        /// <summary>
        /// Picks the access keyword for generated code from the Internal accessor attribute.
        /// </summary>
        protected string CodeModifier => AccessorAttributes.Internal(this) ? "internal" : "public";

        public string CodeTypeName => CompileParam.CodeTypeName(DataType);

        /// <summary>
        /// The aliases reuse the three underlying values, so isConstant == IsConst and Mutable ==
        /// NonConst compare equal.
        /// </summary>
        public enum ConstResult { NonConst, IsConst, Depends,
            // other names used by callers
            isVolatile = NonConst, isConstant = IsConst, isDependent = Depends, NotConst = NonConst, Mutable = NonConst, Variable = NonConst, IsNeverConst = NonConst, IsDynamic = NonConst, Independent = IsConst };
        #endregion

        #region Interface ICodeGenerator
        public virtual void RegisterEnvironment(CodingParameter cp)
        {
        } //override this function to provide defines or impors for the code environment

        public abstract void GenerateCode(string section, CodingParameter cp);
        #endregion

        /// <summary>
        /// MemberwiseClone shares every field, so the attribute collection is cloned to keep
        /// SetAttribute on the copy from changing the original; the AttributeChanged subscribers
        /// are copied along with the other fields.
        /// </summary>
        public virtual PropertyValueTemplate Clone()
        {
            var ret = (PropertyValueTemplate)MemberwiseClone();
            ret.m_attributes = m_attributes?.Clone();
            return ret;
        }

        public virtual void Compile(CompileParam c)
        {
        }

        /// <summary>
        /// Creates the collection on demand and then merges p's attributes through CopyFrom; it
        /// does not check LockAttributes and raises no AttributeChanged.
        /// </summary>
        public void CopyAttributesFrom(PropertyValueTemplate p)
        {
            if (m_attributes == null)
                m_attributes = new AttributeExtendedCollection<Prop, string>();
            if (p.m_attributes != null)
                m_attributes.CopyFrom(p.m_attributes);
        }


        /// <summary>
        /// The copy is built from Name and DataType alone, so attributes, default value and flags
        /// are not carried over.
        /// </summary>
        public virtual PropertyValueTemplate CreateReadonlyCopy()
        {
            return PropertyDataTemplate.Create(Name, DataType);
        }

        public abstract CompiledMemberType CompiledMemberType();

        /// <summary>
        /// The base returns null rather than an empty array, so callers get null when a subclass
        /// does not override.
        /// </summary>
        public virtual Dependency[] DependsFrom()
        {
            return null;
        }

        /// <summary>
        /// Reads the child node named XmlName and stores its value into obj. Nothing happens when
        /// XmlIgnore is set or the node is absent, so the provider keeps its current value. Strings
        /// take InnerText as it is; other types need a TypeConverter, and an empty node yields
        /// DefaultValue or DataType's zero.
        /// </summary>
        public virtual void FromXML(PropertyProvider obj, XMLUniqueNodeList xml)
        {
            if (!XmlIgnore)
            {
                var e = xml[XmlName];
                if (e != null)
                {
                    if (DataType == typeof(string))
                    {
                        set_Value(obj, e.InnerText);
                    }
                    else
                    {
                        TypeConverter conv = TypeDescriptor.GetConverter(DataType);
                        if (conv != null)
                        {
                            // InnerXml is tested rather than InnerText, so an element that holds
                            // only child elements counts as non-empty.
                            if (e.InnerXml == string.Empty) // node isn't null, but its empty
                            {
                                if (DefaultValue != null)
                                {
                                    set_Value(obj, DefaultValue);
                                }
                                else
                                {
                                    set_Value(obj, DataType.GetZero());
                                }
                            }
                            else // parse node
                            {
                                // Reference types go through the serializer cached for (DataType,
                                // XmlName), which reads the node itself as its root element.
                                if (!DataType.IsValueType) // Class or interface
                                {
                                    var ser = GetSerializer(DataType, XmlName);
                                    var reader = new XmlNodeReader(e);
                                    object value = ser.Deserialize(reader);
                                    set_Value(obj, value);
                                }
                                else // struct oder basic
                                {
                                    // Rewrites .NET ToString spellings into XML Schema spellings
                                    // before parsing; the assignment also changes the node in the
                                    // source document.
                                    switch (e.InnerText)
                                    { // the xml reader expects the xml spelling of these values
                                        case "Infinity": e.InnerText = "INF"; break;
                                        case "-Infinity": e.InnerText = "-INF"; break;
                                        case "True": e.InnerText = "true"; break;
                                        case "False": e.InnerText = "false"; break;
                                    }

                                    // Wrapping the text in a dummy element lets the typed
                                    // ReadElementContentAs methods parse it, and Read() moves the
                                    // reader onto that element.
                                    var reader = new XmlTextReader(new StringReader(string.Format("<element>{0}</element>", e.InnerText)));
                                    reader.Read();
                                    switch (Type.GetTypeCode(DataType))
                                    {
                                        case TypeCode.Boolean: set_Value(obj, reader.ReadElementContentAsBoolean()); break;
                                        // Fractional integer text is floored, so "3.7" gives
                                        // 3 and "-0.5" gives -1.
                                        case TypeCode.Int32: set_Value(obj, (int)Math.Round( Math.Floor(reader.ReadElementContentAsDouble()))); break;
                                        // Integer text parses exactly, so large values keep every
                                        // digit; other text such as "2.9" or "1E3" goes through
                                        // double and is floored to 2 or 1000.
                                        case TypeCode.Int64: { var ltext = reader.ReadElementContentAsString(); set_Value(obj, long.TryParse(ltext, System.Globalization.NumberStyles.Integer, System.Globalization.NumberFormatInfo.InvariantInfo, out var lvalue) ? lvalue : (long)Math.Round(Math.Floor(XmlConvert.ToDouble(ltext)))); } break;
                                        case TypeCode.Single: set_Value(obj, reader.ReadElementContentAsFloat()); break;
                                        // INF is turned back into Infinity for double.TryParse,
                                        // which accepts the invariant spellings; text that still
                                        // fails, such as "abc", falls back to DefaultValue cast to
                                        // double.
                                        case TypeCode.Double:
                                            var dtext = reader.ReadElementString().Replace("INF", "Infinity");
                                            if (!double.TryParse(dtext, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out var value))
                                                value = (double)DefaultValue;
                                            set_Value(obj, value);
                                            break;
                                        case TypeCode.Decimal: set_Value(obj, reader.ReadElementContentAsDecimal()); break;
                                        case TypeCode.DateTime: set_Value(obj, reader.ReadElementContentAsDateTime()); break;
                                        case TypeCode.String: set_Value(obj, reader.ReadElementContentAsString()); break;
                                        // Remaining type codes, such as Byte, Char or
                                        // TypeCode.Object for non-primitive structs, use the
                                        // converter on the node's inner text.
                                        default: set_Value(obj, conv.ConvertFromInvariantString(e.InnerText)); break;
                                    }
                                    reader.Close();
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the template itself; overrides can return another accessor, and
        /// GetAccessor&lt;T&gt; tests that accessor for the typed interface first.
        /// </summary>
        public virtual IPropertyAccessor GetAccessor()
        {
            return this;
        }

        /// <summary>
        /// A typed wrapper is built when T equals DataType or is a base of it according to
        /// IsBaseOf, for example object for a double property; any other T throws
        /// NotSupportedException.
        /// </summary>
        public virtual IPropertyAccessor<T> GetAccessor<T>()
        {
            if (GetAccessor() is IPropertyAccessor<T> ret) return ret;
            if (typeof(T) == DataType || typeof(T).IsBaseOf(DataType))
                return OptimisticConstructor.Create<T>(this);
            throw new NotSupportedException(
                $"Member {Name} is not of Type {typeof(T).Name}");
        }

        /// <summary>
        /// Raised by SetAttribute, and so by ClearAttribute, after the value is stored;
        /// PropertyVariable listens to it to follow synonyms, replacements and removals.
        /// </summary>
        public delegate void AttributeChangedDelegate(PropertyValueTemplate sender, AttrID<Prop> attribute);
        public event AttributeChangedDelegate AttributeChanged;

        /// <summary>
        /// Reference equality in the base; overrides can widen the match.
        /// </summary>
        public virtual bool IsOrIsWrapped(PropertyValueTemplate pvt)
        {
            return this == pvt;
        }

        /// <summary>
        /// Turns the null that PrepareMultiply returns by default into an InvalidOperationException
        /// that names this property.
        /// </summary>
        public MultiplyParticels SafePrepareMultiply(IReadonlyTemplate t)
        {
            return PrepareMultiply(t) ?? throw new InvalidOperationException($"item {Name} cannot be multiplied");
        }

        public virtual MultiplyParticels PrepareMultiply(IReadonlyTemplate t)
        {
            return null;
        }

        /// <summary>
        /// Without a collection the result is default(T), for example null for string and 0 for
        /// int.
        /// </summary>
        public T GetAttribute<T>(AttrID<Prop> id)
        {
            return (T)(m_attributes?.GetAttribute<T>(id) ?? default(T));
        }

        /// <summary>
        /// The typed id carries its own default, which is used when no collection exists or the
        /// lookup yields null.
        /// </summary>
        public T GetAttribute<T>(AttrID<Prop, T> id)
        {
            return (T)(m_attributes?.GetAttribute<T>(id.id) ?? id.Default);
        }

        public IEnumerable<string> DumpAttributes()
        {
            return m_attributes?.Dump();
        }

        public bool HasAttribute(AttrID<Prop> id)
        {
            return m_attributes?.HasAttribute(id) ?? false;
        }

        /// <summary>
        /// Throws while LockAttributes is set; otherwise creates the collection on first use,
        /// stores the value and then raises AttributeChanged with the untyped id.
        /// </summary>
        public void SetAttribute<T>(AttrID<Prop> id, T value)
        {
            if (LockAttributes)
                throw new InvalidOperationException("attributes are readonly");
            if (m_attributes == null)
                m_attributes = new AttributeExtendedCollection<Prop, string>();
            m_attributes.SetAttribute(id, value);
            AttributeChanged?.Invoke(this, id);
        }

        public void SetAttribute<T>(AttrID<Prop, T> id, T value)
        {
            SetAttribute(id.id, value);
        }

        /// <summary>
        /// Clearing is a write of default(TValue), so it also throws while attributes are locked
        /// and it still raises AttributeChanged.
        /// </summary>
        public void ClearAttribute<TValue>(AttrID<Prop> id)
        {
            SetAttribute<TValue>(id, default(TValue));
        }

        /// <summary>
        /// Writes the typed id's own default instead of default(TValue).
        /// </summary>
        public void ClearAttribute<TValue>(AttrID<Prop, TValue> id)
        {
            SetAttribute(id, id.Default);
        }

        /// <summary>
        /// Backed by the lockattributes bit of m_flags; setting or clearing it leaves the xmlignore
        /// bit untouched.
        /// </summary>
        public bool LockAttributes
        {
            get { return (m_flags & Flags.lockattributes) != 0; }
            set
            {
                if (value)
                    m_flags |= Flags.lockattributes;
                else
                    m_flags &= ~Flags.lockattributes;
            }
        }

        /// <summary>
        /// Code text is the name followed by whatever the calling convention appends for this
        /// property.
        /// </summary>
        public virtual string ToCodeString(LanguageFormatter language, ICodeCalling cc)
        {
            return Name + cc.Convention(this);
        }

        /// <summary>
        /// Writes obj's value into the child node named XmlName. A missing node is created and
        /// registered, and an existing one is emptied with RemoveAll, which also drops its XML
        /// attributes. A null value leaves the node empty, and for non-string types FromXML later
        /// reads that as DefaultValue or zero.
        /// </summary>
        public virtual void ToXML(PropertyProvider obj, XmlDocument doc, XMLUniqueNodeList xml)
        {
            if (!XmlIgnore)
            {
                var node = xml[XmlName];
                if (node == null)
                {
                    node = doc.CreateElement(XmlName);
                    xml[XmlName] = node;
                }
                else
                    node.RemoveAll();
                object value = get_Value(obj);
                if (value != null)
                {
                    // XmlTextWriter.WriteValue writes the XML Schema spelling, for example true or
                    // INF, which FromXML parses back.
                    if (DataType.IsValueType | DataType == typeof(string))
                    {
                        var sw = new StringWriter();
                        var xmlw = new XmlTextWriter(sw);
                        xmlw.WriteValue(value);
                        xmlw.Close();
                        node.InnerText = sw.ToString();
                    }
                    else
                    {
                        // Other types are serialized with XmlName as their root, and only the
                        // root's inner XML is copied, so the node itself acts as the root when
                        // read back.
                        var ser = GetSerializer(DataType, XmlName);
                        var swt = new StringWriter();
                        ser.Serialize(swt, value);
                        var nodedoc = new XmlDocument();
                        nodedoc.LoadXml(swt.ToString());
                        node.InnerXml = nodedoc.DocumentElement.InnerXml;
                    }
                }
            }
        }

        /// <summary>
        /// The setter coerces the value to DataType. Null becomes DataType's zero, and a string
        /// goes through invariant parsing, so "1.5" for a double gives 1.5. Another type is
        /// converted when the converter accepts it; otherwise the value is kept with its own type.
        /// </summary>
        public object DefaultValue
        {
            get { return m_defaultvalue; }
            set
            {
                if (value == null)
                    value = DataType.GetZero();
                else if (value.GetType() != DataType)
                {
                    TypeConverter conv = TypeDescriptor.GetConverter(DataType);
                    if (value is string)
                        value = conv.ConvertFromInvariantString((string)value);
                    else if (conv.CanConvertFrom(value.GetType()))
                        value = conv.ConvertFrom(value);
                }
                m_defaultvalue = value;
            }
        }

        public String Name { get { return m_name; } }
        /// <summary>
        /// Registers a parser function for this property, wrapped in a PropertyVariable that has no
        /// template.
        /// </summary>
        public void AddFunction(Vocabulary v)
        {
            v.AddFunction(ParserCreator.CreateFunction(v, new PropertyVariable(this), false));
        }

        /// <summary>
        /// When set, FromXML and ToXML skip this property entirely.
        /// </summary>
        public bool XmlIgnore
        {
            get { return (m_flags & Flags.xmlignore) != 0; }
            set
            {
                if (value)
                    m_flags |= Flags.xmlignore;
                else
                    m_flags &= ~Flags.xmlignore;
            }
        }

        /// <summary>
        /// Falls back to the property name when no XmlNameAttr was stored.
        /// </summary>
        public string XmlName => GetAttribute(AccessorAttributes.XmlNameAttr) ?? m_name;

        public override string ToString()
        {
            return $"{GetType().Name} {Name}; {DataType} Writeable:{Writeable}";
        }

        /// <summary>
        /// DataType drives the XML parsing branch, the default value conversion and which T
        /// GetAccessor&lt;T&gt; accepts.
        /// </summary>
        public abstract Type DataType { get; }

        #region property
        public abstract object get_Value(PropertyProvider provider);
        public abstract void set_Value(PropertyProvider provider, object value);
        public abstract void CopyValue(PropertyProvider source, PropertyProvider target);
        public abstract bool Writeable { get; }

        public virtual bool CallWithParenthesis => true;

        public abstract ConstResult IsConst();
        #endregion
        [Flags]
        enum Flags { xmlignore = 0x1, lockattributes = 0x2 }

        /// <summary>
        /// Shared by all instances and guarded by a lock, because XmlSerializer construction is
        /// costly and the same type and root pair recurs on every XML read or write.
        /// </summary>
        private static readonly Dictionary<Tuple<Type, string>, XmlSerializer> s_serializers = new Dictionary<Tuple<Type, string>, XmlSerializer>();

        /// <summary>
        /// Builds the serializer once per (type, root) pair under the lock; the root is part of the
        /// key, so one type with different XmlName values gets separate serializers.
        /// </summary>
        private static XmlSerializer GetSerializer(Type type, string root)
        {
            lock (s_serializers)
            {
                var key = Tuple.Create(type, root);
                if (!s_serializers.TryGetValue(key, out var ser))
                {
                    ser = new XmlSerializer(type, new XmlRootAttribute(root));
                    s_serializers.Add(key, ser);
                }
                return ser;
            }
        }

        #region internal helper
        /// <summary>
        /// Builds OptimisticPropertyAccessor&lt;T&gt; by reflection and keeps one looked-up
        /// constructor per requested type.
        /// </summary>
        class OptimisticConstructor
        {
            #region internal helper
            private static readonly AutoDictionary<Type, OptimisticConstructor> constructOptimistic
                           = new AutoDictionary<Type, OptimisticConstructor>(delegate (Type desiredType) { return new OptimisticConstructor(desiredType); } );

            System.Reflection.ConstructorInfo ctor;

            /// <summary>
            /// Closes the generic accessor over target and looks up its constructor that takes a
            /// single PropertyValueTemplate.
            /// </summary>
            public OptimisticConstructor(Type target)
            {
                var contype = typeof(OptimisticPropertyAccessor<>).MakeGenericType(target);
                ctor = contype.GetConstructor(new Type[] { typeof(PropertyValueTemplate) });
            }

            /// <summary>
            /// The result is untyped; the generic Create casts it to the requested interface.
            /// </summary>
            private object Create(PropertyValueTemplate pvt)
            {
                return ctor.Invoke(new object[] { pvt });
            }
            #endregion

            public static IPropertyAccessor<T> Create<T>(PropertyValueTemplate pvt)
            {
                // The cache key is T, so the accessor is typed by T and the cast to
                // IPropertyAccessor<T> succeeds for DataType and its base types.
                return (IPropertyAccessor<T>)constructOptimistic[typeof(T)].Create(pvt);
            }
        }

        /// <summary>
        /// Typed view over any template that holds no state of its own; reads cast the boxed value
        /// to T, and writes pass the value through as object.
        /// </summary>
        private class OptimisticPropertyAccessor<T> : IPropertyAccessor<T>, IReadOnlyAccessor<T>
        {
            private readonly PropertyValueTemplate pvt;

            public OptimisticPropertyAccessor(PropertyValueTemplate pvt)
            {
                this.pvt = pvt;
            }

            public T this[PropertyProvider provider]
            {
                get { return (T)pvt.get_Value(provider); }
                set { pvt.set_Value(provider, value); }
            }

            public string Name => pvt.Name;

            public IDType<Prop> ID
            {
                get => pvt.ID;
                // The ID belongs to the wrapped template, so assigning it through this view
                // throws.
                set => throw new NotSupportedException();
            }

            public object get_Value(PropertyProvider provider)
            {
                return pvt.get_Value(provider);
            }

            public void set_Value(PropertyProvider provider, object value)
            {
                pvt.set_Value(provider, value);
            }

            public void CopyValue(PropertyProvider source, PropertyProvider target)
            {
                // Copies through get and set, so the wrapped template's own CopyValue override is
                // not used.
                pvt.set_Value(target, pvt.get_Value(source));
            }

            public bool Writeable => pvt.Writeable;
        }
        #endregion
    }
}
