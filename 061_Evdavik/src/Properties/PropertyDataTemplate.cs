/*
 * Defines a property whose value lives in the provider's Storage slot instead of in a CLR member.
 * The storage index is handed in later through IStorableProperty and starts out as Invalid.
 * set_Value turns incoming values into the declared type with null/DBNull handling and
 * TypeConverter conversion, and CopyValue reuses that same path. CreateDefaultData supplies an
 * initial value for a fresh slot. GenerateCode writes a const, field or property declaration for
 * the "Member" section. The static Create makes instances through a per-type cache of
 * PropertyDataTemplate<T> constructors.
 */
using System;
using Evdavik.Algebra.Collections;
using Evdavik.Collections;
using System.ComponentModel;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    public class PropertyDataTemplate : PropertyValueTemplate, IStorableProperty
    {
        /// <summary>
        /// Position of this property's value in PropertyProvider.Storage. It stays
        /// StorageIndex.Invalid until the index is set through IStorableProperty.StorageIndex, so
        /// reading or writing values needs that assignment first.
        /// </summary>
        protected StorageIndex m_DynamicDataIndex;



        protected readonly Type m_type;
        protected PropertyDataTemplate(string name,System.Type type)
            : base(name,null)
        {
            m_DynamicDataIndex = StorageIndex.Invalid;

            m_type = type;
        }

        /// <summary>
        /// The checks run in priority order. A steady constant becomes a constant, even if
        /// AsPropertyAttribute is also set. Next comes property when that attribute is true, and
        /// field otherwise.
        /// </summary>
        public override CompiledMemberType CompiledMemberType()
        {
            if (AccessorAttributes.SteadyConstant(this))
                return Compiler.CompiledMemberType.constant;
            if (this.GetAttribute<bool>(CompilerOptions.AsPropertyAttribute))
                return Compiler.CompiledMemberType.property;
            return Compiler.CompiledMemberType.field;
        }

        public override void GenerateCode(string section, CodingParameter cp)
        {
            if (section == "Member")
            {
                cp.Comment(this.Name, this.GetAttribute<string>(AccessorAttributes.CommentAttribute));
                if (AccessorAttributes.SteadyConstant(this))
                {
                    cp.writer.WriteLine("{2} const {1} {0} = {3};", Name, CodeTypeName, CodeModifier, this.GetAttribute<string>(AccessorAttributes.ConstantValueAttribute));
                    return;
                }
                // Changeless data only turns readonly when the coding parameters ask for it.
                // Otherwise it keeps a setter and is marked only by the comment.
                bool ChangeLessField = cp.ChangelessAsReadonly && AccessorAttributes.Changeless(this);
                if (cp.DataAsProperty)
                {
                    // A backing field m_Name is needed whenever the accessors must hold extra code
                    // or the field must be readonly. A plain auto-property cannot do either.
                    if (ChangeLessField || cp.Notify)
                    {
                        cp.writer.WriteLine("private {2}{1} m_{0};", Name, CodeTypeName, ChangeLessField ? "readonly " : "");


                        // When the class has a DebugNotify section, each read and write calls
                        // OnNotify with the property name and the kind of access. A readonly field
                        // gets only the get part.
                        if (cp.Notify && cp.CurrentClass.HasSection("DebugNotify"))
                        {
                            cp.writer.WriteLine("[DebugMark] {2} {1} {0} {{ get {{ OnNotify(\"{0}\", DebugAccessStyle.Read); return m_{0};}}", Name, CodeTypeName, CodeModifier);
                            if (!ChangeLessField)
                            {
                                cp.writer.WriteLine("set {{ OnNotify(\"{0}\", DebugAccessStyle.Write); m_{0} = value; }}", Name, CodeTypeName, CodeModifier);
                            }
                            cp.writer.WriteLine("}");
                        }
                        else
                        {
                            cp.writer.Write("{2} {1} {0} {3} {{ get {{ return m_{0};}} ", Name, CodeTypeName, CodeModifier, AccessorAttributes.Changeless(this) ? "/* changeless */" : "");
                            if (!ChangeLessField)
                                cp.writer.WriteLine("set {{ m_{0} = value; }}", Name);
                            cp.writer.WriteLine("}");
                        }
                    }
                    else
                    {
                        cp.writer.WriteLine("{2} {1} {0} {{get; set;}} {3}", Name, CodeTypeName, CodeModifier, AccessorAttributes.Changeless(this) ? "/* changeless */" : "");
                    }
                }
                else
                {
                    string modifier = CodeModifier;
                    if (ChangeLessField) modifier += " readonly";
                    cp.writer.WriteLine("{2} {1} {0}; {3}", Name, CodeTypeName, modifier, AccessorAttributes.Changeless(this) ? "/* changeless */" : "");
                }
            }
        }

        public override ConstResult IsConst()
        {
            return ConstResult.Depends;
        }

        public override MultiplyParticels PrepareMultiply(IReadonlyTemplate t)
        {
            if (DataType != typeof(double)) return null;
            if (!Writeable) return null;
            return new MultiplyParticels(GetAccessor<double>(), t, false);
        }


        #region IDynamicProperty Members

        StorageIndex IStorableProperty.StorageIndex
        {
            get { return m_DynamicDataIndex; }
            set { m_DynamicDataIndex = value; }
        }

    
        public override Type DataType
        {
            get { return m_type; }
        }

        public override bool CallWithParenthesis
        {
            get { return false; }
        }

        public override object get_Value(PropertyProvider provider)
        {
            return provider.Storage[m_DynamicDataIndex];
        }

        /// <summary>
        /// A value that already has exactly the declared type is stored unchanged. Anything else
        /// goes through the TypeConverter for the declared type, using ConvertFrom.
        /// </summary>
        public override void set_Value(PropertyProvider provider, object value)
        {
            // An empty control's DBNull (a binding's null) is stored as null.
            if (value == null || value is DBNull)
            {
                provider.Storage[m_DynamicDataIndex] = null;
                return;
            }

            if (value.GetType() == m_type)
            {
                provider.Storage[m_DynamicDataIndex] = value;
            }
            else
            {
                TypeConverter conv = TypeDescriptor.GetConverter(m_type);
                if (conv == null) throw new System.InvalidOperationException();
                // For an int property, a double or float is not given to the int converter.
                // Instead the value's own converter is asked to ConvertTo int.
                if (m_type == typeof(int))
                {
                    if (value is double || value is float)
                    {
                        conv = TypeDescriptor.GetConverter(value);
                        provider.Storage[m_DynamicDataIndex] = conv.ConvertTo(value, m_type);
                        return;
                    }
                }
                provider.Storage[m_DynamicDataIndex] = conv.ConvertFrom(value);

            }
        }

        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            set_Value(target, get_Value(source));
        }

        public override bool Writeable
        {
            get { return true; }
        }
        #endregion

        #region IStorableProperty Members
        /// <summary>
        /// DefaultValue wins first, then the cached computed default. Otherwise the default is
        /// false for bool, the empty string for string, and the current time for DateTime. That
        /// time is cached, so later calls return the same moment. Other value types are converted
        /// from the invariant string "0". Any remaining reference type yields null, which is not
        /// cached and is worked out again on each call.
        /// </summary>
        object IStorableProperty.CreateDefaultData()
        {
            var defVal = DefaultValue ?? m_innerDefaultValue;
            if (defVal != null)
                return defVal;
            if (DataType == typeof(bool))
                m_innerDefaultValue = false;
            else
                if (DataType == typeof(string))
                m_innerDefaultValue = string.Empty;
            else
                if (DataType == typeof(DateTime))
                m_innerDefaultValue = DateTime.Now;
            else
                if (DataType.IsValueType)
                m_innerDefaultValue = TypeDescriptor.GetConverter(DataType).ConvertFromInvariantString("0");
            return m_innerDefaultValue;
            
        }
        private object m_innerDefaultValue;
        #endregion
    

        
        /// <summary>
        /// Caches, per data type, the ConstructorInfo of PropertyDataTemplate&lt;T&gt;(string). The
        /// reflection lookup is then paid only when a type's entry is first built by the
        /// dictionary's factory lambda.
        /// </summary>
        private class OptimisticConstructor
        {
            private System.Reflection.ConstructorInfo ctor;

            public OptimisticConstructor(Type target)
            {
                var pp = typeof(PropertyDataTemplate<>).MakeGenericType(target);
                ctor = pp.GetConstructor(new Type[] {typeof (string)});
            }

            private object Create(string name)
            {
                return ctor.Invoke(new object[] {name});
            }

            private static readonly AutoDictionary<Type, PropertyDataTemplate.OptimisticConstructor> constructOptimistic =
                new AutoDictionary<Type, PropertyDataTemplate.OptimisticConstructor>(desiredType => new PropertyDataTemplate.OptimisticConstructor(desiredType));


            public static PropertyDataTemplate Create(string name, Type t)
            {
                return ((PropertyDataTemplate) (constructOptimistic[t].Create(name)));
            }
        }

        public static PropertyDataTemplate Create(string name, Type t)
        {
            return OptimisticConstructor.Create(name, t);
        }
    }
    public class PropertyDataTemplate<T> : PropertyDataTemplate,IPropertyAccessor<T>
    {
        
        public PropertyDataTemplate(string name)
            : base(name,typeof(T))
        {
        }

        #region IPropertyAccessor<T> Members

        /// <summary>
        /// The getter unboxes the stored object to T. If a value-type T has a null slot (for
        /// example after setting DBNull), the unboxing throws NullReferenceException.
        /// </summary>
        public T this[PropertyProvider provider]
        {
            get { return (T)get_Value(provider); }
            set { set_Value(provider, value); }
        }

        #endregion

       
    }
}
