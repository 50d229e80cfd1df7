/*
 * Method-backed template that reads its value through a delegate compiled once from an expression
 * tree instead of invoking the method by reflection on each read; writing and copying are not
 * supported.
 */
using System;
using System.Linq.Expressions;

namespace Evdavik.Properties
{
    /// <summary>
    /// A property with method
    /// </summary>
    /// <typeparam name="P">provider type</typeparam>
    /// <typeparam name="T">value type</typeparam>
    public class PropertyMethodTemplate<P,T> : PropertyMethodTemplate , IReadOnlyAccessor<T> where P : PropertyProvider
    {
        private readonly Func<P,T> m_getaccessor;

        public PropertyMethodTemplate(System.Reflection.MethodInfo field):base(field)
        {
            // Builds p => p.Method(); the method must be a parameterless instance method callable
            // on P and returning T, otherwise building or compiling the lambda throws.
            var p = Expression.Parameter(typeof(P), "p");
            var expr = Expression.Lambda<Func<P, T>>(Expression.Call(p, field), p);
            m_getaccessor = expr.Compile();
        }

        public T this[PropertyProvider provider]
        {
            // The provider is cast to P, so a provider of another type throws
            // InvalidCastException.
            get { return m_getaccessor((P)provider); }
            set {  throw new NotSupportedException(); }
        }

        public override object get_Value(PropertyProvider provider)
        {
            return m_getaccessor((P) provider);
        }

        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            throw new NotSupportedException("cannot set value of a method");
        }
   
        public override IPropertyAccessor<R> GetAccessor<R>()
        {
            // Succeeds only when this template implements IPropertyAccessor<R>; otherwise a
            // NotSupportedException names the member and the requested type.
            var ret = this as IPropertyAccessor<R>;           
            if (ret == null) throw new NotSupportedException("Member " + Name + " is not of Type " + typeof(R).Name);
            return ret;
        }
    }
}
