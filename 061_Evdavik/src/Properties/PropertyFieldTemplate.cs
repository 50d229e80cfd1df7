/*
 * Wraps a reflected field or property of a PropertyProvider subclass as a property template.
 * PropertyFieldTemplate works through FieldInfo reflection, and its typed subclass
 * PropertyFieldTemplate<TProvider,TField> replaces that with delegates compiled once from
 * expression trees. Those delegates cover get, set, multiply, multiply-and-round and add.
 * GenericTemplate.Create takes a member by name or MemberInfo and builds the matching typed
 * template: field, property or method. PropertyPropertyTemplate<TProvider,TProperty> does the same
 * for properties through their getter and setter methods. The typed classes return themselves from
 * GetAccessor<T> when they implement IPropertyAccessor<T>.
 */
using System;
using System.Linq;
using Evdavik.Compiler;
using System.Reflection;
using System.Reflection.Emit;
using Evdavik.Algebra.Collections;
using System.Linq.Expressions;

namespace Evdavik.Properties
{
    public class PropertyFieldTemplate : PropertyMemberTemplate
    {
        protected readonly FieldInfo m_field;
        public PropertyFieldTemplate(FieldInfo field, string xmlname = null) : base(field.Name, xmlname)
        {
            this.m_field = field;
        }

        public override MemberInfo MemberInfo
        {
            
            get
            {
                return m_field;
            }
        }

        public override void GenerateCode(string section, CodingParameter cp)
        {
            
        }

        public override CompiledMemberType CompiledMemberType()
        {
            return Compiler.CompiledMemberType.unknown;
        }
        /// <summary>
        /// Reads the field by reflection from the given object. The typed subclass instead reads
        /// through its compiled getter in get_Value.
        /// </summary>
        public override object GetValue(object obj)
        {
            return m_field.GetValue(obj);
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

        public override void ToXML(PropertyProvider obj, System.Xml.XmlDocument doc, XMLUniqueNodeList xml)
        {
            
        }



        public override Type DataType
        {
            get { return m_field.FieldType; }
        }

        public override void set_Value(PropertyProvider provider, object value)
        {
                m_field.SetValue(provider, value);
        }

        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
                m_field.SetValue(target, m_field.GetValue(source));
        }

        /// <summary>
        /// A field is writable unless it is readonly (IsInitOnly) or a const (IsLiteral). The typed
        /// subclass uses the same test to decide whether to compile write delegates.
        /// </summary>
        public override bool Writeable
        {
            get { return !m_field.IsInitOnly && !m_field.IsLiteral; }
        }

        public override bool CallWithParenthesis => false;
    }

    public static class GenericTemplate
    {
        /// <summary>
        /// GetMember returns every member with that name. SingleOrDefault gives null when there is
        /// none, which Create turns into a null result. It throws InvalidOperationException when
        /// the name matches more than one member, such as overloaded methods.
        /// </summary>
        public static PropertyValueTemplate Create(Type provider, string fieldname)
        {
            return Create(provider, provider.GetMember(fieldname).SingleOrDefault());
        }
        /// <summary>
        /// The member kind selects the generic template, closed over the provider type and the
        /// member's value type. Field and property constructors receive a null xmlname, and the
        /// method constructor takes only the MethodInfo. Members of any other kind, such as events
        /// or nested types, return null.
        /// </summary>
        public static PropertyValueTemplate Create(Type provider, MemberInfo member)
        {
            if (member == null) return null;
            if (member.MemberType == MemberTypes.Field)
            {
                var field = (FieldInfo)member;
                return (PropertyFieldTemplate)typeof(PropertyFieldTemplate<,>).MakeGenericType(provider, field.FieldType).GetConstructor(new Type[] { typeof(FieldInfo), typeof(string) }).Invoke(new object[] { field, null });
            }
            else
            {
                if (member.MemberType == MemberTypes.Property)
                {
                    var prop = (PropertyInfo)member;
                    return (PropertyPropertyTemplate)typeof(PropertyPropertyTemplate<,>).MakeGenericType(provider, prop.PropertyType).GetConstructor(new Type[] { typeof(PropertyInfo), typeof(string) }).Invoke(new object[] { prop, null });
                }
                else
                {
                    if (member.MemberType == MemberTypes.Method)
                    {
                        var method = (MethodInfo)member;
                        return (PropertyMethodTemplate)typeof(PropertyMethodTemplate<,>).MakeGenericType(provider, method.ReturnType).GetConstructor(new Type[] { typeof(MethodInfo) }).Invoke(new object[] { method });
                    }


                }
            }
            return null;
        }

        /// <summary>
        /// A null result passes through as null. A template whose value type is not T fails the
        /// cast with InvalidCastException.
        /// </summary>
        public static IPropertyAccessor<T> Create<T>(Type provider, string fieldname)
        {

            return (IPropertyAccessor<T>)Create(provider, fieldname);


        }

        /// <summary>
        /// Emits a DynamicMethod with visibility checks skipped, so private fields can also be
        /// read. A static field is loaded with Ldsfld and the argument is ignored; an instance
        /// field loads argument 0 and then Ldfld.
        /// </summary>
        static Func<S, T> CreateGetter<S, T>(FieldInfo field)
        {
            string methodName = field.ReflectedType.FullName + ".get_" + field.Name;
            DynamicMethod setterMethod = new DynamicMethod(methodName, typeof(T), new Type[1] { typeof(S) }, true);
            ILGenerator gen = setterMethod.GetILGenerator();
            if (field.IsStatic)
            {
                gen.Emit(OpCodes.Ldsfld, field);
            }
            else
            {
                gen.Emit(OpCodes.Ldarg_0);
                gen.Emit(OpCodes.Ldfld, field);
            }
            gen.Emit(OpCodes.Ret);
            return (Func<S, T>)setterMethod.CreateDelegate(typeof(Func<S, T>));
        }
        /// <summary>
        /// Mirrors CreateGetter. A static field stores argument 1 with Stsfld, and an instance
        /// field loads the target and the value before Stfld.
        /// </summary>
        static Action<S, T> CreateSetter<S, T>(FieldInfo field)
        {
            string methodName = field.ReflectedType.FullName + ".set_" + field.Name;
            DynamicMethod setterMethod = new DynamicMethod(methodName, null, new Type[2] { typeof(S), typeof(T) }, true);
            ILGenerator gen = setterMethod.GetILGenerator();
            if (field.IsStatic)
            {
                gen.Emit(OpCodes.Ldarg_1);
                gen.Emit(OpCodes.Stsfld, field);
            }
            else
            {
                gen.Emit(OpCodes.Ldarg_0);
                gen.Emit(OpCodes.Ldarg_1);
                gen.Emit(OpCodes.Stfld, field);
            }
            gen.Emit(OpCodes.Ret);
            return (Action<S, T>)setterMethod.CreateDelegate(typeof(Action<S, T>));
        }
        
    }

    
    
    /// <summary>
    /// The compiled delegates are built once per template in the constructor. Every call then casts
    /// the provider to TProvider, and a provider of another type throws InvalidCastException.
    /// </summary>
    public class PropertyFieldTemplate<TProvider,TField> : PropertyFieldTemplate, IReadOnlyAccessor<TField>,IPropertyAccessor<TField>,IMul,IAdd
        where TProvider:PropertyProvider
    {
        private readonly Func<TProvider, TField> m_getaccessor;
        private readonly Action<TProvider, TField> m_setaccessor;
        private readonly Action<TProvider, double> m_mulaccessor;
        private readonly Action<TProvider, double, int> m_mulaccessorprec;
        private readonly Action<TProvider, double> m_addaccessor;
        



        public PropertyFieldTemplate(FieldInfo field, string xmlname = null)
            : base(field, xmlname)
        {
            // For a static field, MakeMemberAccess gets a null instance, so the lambda still takes
            // p but never uses it.
            ParameterExpression objPointer = Expression.Parameter(typeof(TProvider), "p");
           
                var getLambdaExpr =
                Expression.Lambda<Func<TProvider, TField>>(
                    Expression.MakeMemberAccess(field.IsStatic ? null : objPointer, field),objPointer);
                m_getaccessor = getLambdaExpr.Compile();
            // The write delegates are compiled only for fields that are neither readonly nor
            // const, and the arithmetic ones only when TField is double. In every other case those
            // fields stay null, and calling the matching setter, Mul or Add throws
            // NullReferenceException.
            if (!field.IsInitOnly && !field.IsLiteral)
            {
                                var objPointerSet = Expression.Parameter(typeof(TProvider), "p");
                        var newValue = Expression.Parameter(typeof(TField), "value");
                var setLambdaExpr =
                Expression.Lambda<Action<TProvider, TField>>(
                    
                    Expression.Assign(Expression.MakeMemberAccess(field.IsStatic ? null : objPointerSet, field), newValue),objPointerSet,newValue);
                m_setaccessor = setLambdaExpr.Compile();
                if (typeof(TField) == typeof(double))
                {
                        var objPointerMul = Expression.Parameter(typeof(TProvider), "p");
                        var factor = Expression.Parameter(typeof(double), "value");
                    var mulLambdaExpr =
                    Expression.Lambda<Action<TProvider, double>>(
                        Expression.MultiplyAssign(Expression.MakeMemberAccess(field.IsStatic ? null : objPointerMul, field), factor), objPointerMul, factor);
                    m_mulaccessor = mulLambdaExpr.Compile();

                        // Fresh parameters are created for each lambda. The compiled action
                        // assigns field = Math.Round(field * factor, precision). For example, with
                        // field 1.234, factor 10 and precision 1, the product 12.34 rounds to
                        // 12.3.
                        objPointerMul = Expression.Parameter(typeof(TProvider), "p");
                        factor = Expression.Parameter(typeof(double), "value");
                        var precision = Expression.Parameter(typeof(int), "precision");
                    var mulPrecLambdaExpr =
                    Expression.Lambda<Action<TProvider, double, int>>(
                        Expression.Assign(Expression.MakeMemberAccess(field.IsStatic ? null : objPointerMul, field),
                        Expression.Call(typeof(Math).GetMethod("Round", new Type[2] { typeof(double), typeof(int) }),
                        Expression.Multiply(Expression.MakeMemberAccess(field.IsStatic ? null : objPointerMul, field), factor), precision)),
                        objPointerMul, factor, precision);
                    m_mulaccessorprec = mulPrecLambdaExpr.Compile();

                        // Because this branch only runs when TField is double, the TField-typed
                        // parameter matches the double in the Action signature. The action
                        // performs field += value.
                        objPointerMul = Expression.Parameter(typeof(TProvider), "p");
                        factor = Expression.Parameter(typeof(TField), "value");
                    var addLambdaExpr =
                    Expression.Lambda<Action<TProvider, double>>(
                        Expression.AddAssign(Expression.MakeMemberAccess(field.IsStatic ? null : objPointerMul, field), factor), objPointerMul, factor);
                    m_addaccessor = addLambdaExpr.Compile();
                }
            }
        }
        
        #region IReadOnlyAccessor<TField> Members

        public TField this[PropertyProvider provider]
        {
            get { return m_getaccessor((TProvider)provider); }
            set { m_setaccessor((TProvider)provider, value); }
        }

        #endregion
        #region IPropertyAccessor<TField> Members
        public override object get_Value(PropertyProvider provider)
        {
            return m_getaccessor((TProvider)provider);
        }
        #endregion
        #region IMul Members

        public void Mul(PropertyProvider source, double factor)
        {
            m_mulaccessor((TProvider)source, factor);
        }       
        public void Mul(PropertyProvider source, double factor,int precision)
        {
            m_mulaccessorprec((TProvider)source, factor,precision);
            
        }

        #endregion

        #region IAdd Members

        public void Add(PropertyProvider source, double factor)
        {
            m_addaccessor((TProvider)source, factor);
        }

        #endregion

        public override void set_Value(PropertyProvider provider, object value)
        {
            m_setaccessor((TProvider)provider, (TField)value);
        }

        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            m_setaccessor((TProvider)target, m_getaccessor((TProvider)source));
        }

        /// <summary>
        /// Returns this template when it implements IPropertyAccessor&lt;T&gt;, which holds for T
        /// equal to TField. Otherwise it throws NotSupportedException naming the member and the
        /// requested type.
        /// </summary>
        public override IPropertyAccessor<T> GetAccessor<T>()
        {
            var r = this as IPropertyAccessor<T>;

            if (!(this is IPropertyAccessor<T>)) throw new NotSupportedException("Member " + Name + " is not of Type " + typeof(T).Name);
            return r;
        }
    }

    public class PropertyPropertyTemplate<TProvider,TProperty> : PropertyPropertyTemplate, IReadOnlyAccessor<TProperty>, IPropertyAccessor<TProperty>
        where TProvider:PropertyProvider
    {

        private readonly Func<TProvider, TProperty> m_getaccessor;
        private readonly Action<TProvider, TProperty> m_setaccessor;
        public PropertyPropertyTemplate(PropertyInfo prop, string xmlname = null)
            : base(prop, xmlname)
        {
            ParameterExpression objPointer = Expression.Parameter(typeof(TProvider), "p");

            // The getter is compiled as a direct call to the property's get method on p.
            // GetGetMethod(true) also finds non-public getters.
            var getLambdaExpr =
            Expression.Lambda<Func<TProvider, TProperty>>(
                Expression.Call(objPointer,prop.GetGetMethod(true)), objPointer);
            m_getaccessor = getLambdaExpr.Compile();
            // A setter delegate exists only for writable properties. GetSetMethod(true) also
            // accepts a non-public set method.
            if (m_prop.CanWrite)
            {
                var objPointerSet = Expression.Parameter(typeof(TProvider), "p");
                var newValue = Expression.Parameter(typeof(TProperty), "value");
                var setLambdaExpr =
                Expression.Lambda<Action<TProvider, TProperty>>(

                    Expression.Call(objPointerSet,prop.GetSetMethod(true), newValue), objPointerSet, newValue);
                m_setaccessor = setLambdaExpr.Compile();
            }
        }

        #region IReadOnlyAccessor<TProperty> Members

        public TProperty this[PropertyProvider provider]
        {
            get {return m_getaccessor((TProvider)provider); }
            set { m_setaccessor((TProvider)provider, value); }
        }
        #endregion
        #region IPropertyAccessor<TField> Members
        public override object get_Value(PropertyProvider provider)
        {
            return m_getaccessor((TProvider)provider);
        }

        /// <summary>
        /// CanWrite is checked before the value is cast, so a read-only property gives
        /// InvalidOperationException here. The indexer setter and CopyValue call the setter
        /// delegate without that check.
        /// </summary>
        public override void set_Value(PropertyProvider provider, object value)
        {
            if (!m_prop.CanWrite) throw new InvalidOperationException("Cannot write value of " + m_name);
            m_setaccessor((TProvider)provider, (TProperty)value);
        }
        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            m_setaccessor((TProvider)target, m_getaccessor((TProvider)source));
        }
        #endregion
        public override IPropertyAccessor<T> GetAccessor<T>()
        {
            var r = this as IPropertyAccessor<T>;

            if (!(this is IPropertyAccessor<T>)) throw new NotSupportedException("Member " + Name + " is not of Type " + typeof(T).Name);
            return r;
        }
    }
}
