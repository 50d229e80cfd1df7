/*
 * Builds a property template around an IPropertyAccessor that was supplied from outside, and
 * forwards value reads, writes and copies to that accessor. Create picks between this untyped
 * class and the typed subclass PropertyAccessorTemplate<T>, depending on whether the accessor
 * matches the declared data type. Such templates are never emitted as generated code. GenerateCode
 * and IsConst throw, and CompiledMemberType reports unknown. Multiplication setup, dependency
 * lists and the Formula text are all read from the accessor itself. If the accessor is a member
 * template, they come from the reflected member; otherwise they come from the accessor's own
 * class.
 */
using System;
using System.Linq;
using System.Reflection;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    public class PropertyAccessorTemplate : PropertyValueTemplate
    {
        protected readonly IPropertyAccessor m_accessor;
        protected readonly Type m_DataType;
        protected readonly bool m_writable;
        protected PropertyAccessorTemplate(string name, IPropertyAccessor acc, Type DataType, bool writable,string xmlname=null)
            : base(name,xmlname)
        {
            m_writable = writable;
            m_DataType = DataType ?? throw new ArgumentNullException();
            m_accessor = acc ?? throw new ArgumentNullException() ;
        }

        /// <summary>
        /// Checks at run time whether acc implements IPropertyAccessor&lt;DataType&gt;. If it does,
        /// it reflects the constructor (string, IPropertyAccessor&lt;T&gt;, bool, string) of
        /// PropertyAccessorTemplate&lt;DataType&gt; and invokes it. For example, a double accessor
        /// that implements IPropertyAccessor&lt;double&gt; produces a
        /// PropertyAccessorTemplate&lt;double&gt;. Any other accessor falls back to the untyped
        /// protected constructor.
        /// </summary>
        public static PropertyAccessorTemplate Create(string name, IPropertyAccessor acc, Type DataType, bool writable, string xmlname = null)
        {
            Type accType = typeof(IPropertyAccessor<>).MakeGenericType(DataType);
            if (accType.IsAssignableFrom(acc.GetType()))
            {
                return (PropertyAccessorTemplate)typeof(PropertyAccessorTemplate<>).MakeGenericType(DataType).GetConstructor(new Type[] { typeof(string), accType, typeof(bool), typeof(string) }).Invoke(new object[] { name, acc, writable, xmlname });
            }
            return new PropertyAccessorTemplate(name, acc, DataType, writable,xmlname);


        }

        public override IPropertyAccessor GetAccessor()
        {
            return m_accessor;
        }

        public override CompiledMemberType CompiledMemberType()
        {
            return Compiler.CompiledMemberType.unknown;
        }

        public override void GenerateCode(string section, CodingParameter cp)
        {
            throw new NotSupportedException("CreateCode should not be called for accessors");
        }

        public override ConstResult IsConst()
        {
            throw new InvalidOperationException("IsConst should not be called for accessors");
        }

        /// <summary>
        /// An accessor that implements IMul is cast straight to IPropertyAccessor&lt;double&gt;, so
        /// it must also be a double accessor or the cast throws. Otherwise t is read as a
        /// ProviderTemplate. When its SourceTemplate differs from t, the source template's own safe
        /// template for this accessor prepares the multiplication, and the result is moved onto t.
        /// When t is its own source, null is returned.
        /// </summary>
        public override MultiplyParticels PrepareMultiply(IReadonlyTemplate t)
        {
            if (m_accessor as IMul != null)
                return new MultiplyParticels((IPropertyAccessor<double>)m_accessor, t, false);
            ProviderTemplate it = t as ProviderTemplate;
            var g = it.SourceTemplate;
            if (t != g)
            {
                var temp = g.GetSafeTemplate(m_accessor).PrepareMultiply(g);
                temp?.ChangeTemplate(t);
                return temp;
            }
            else return null;
        }

        public override Type DataType
        {
            get { return m_DataType; }
        }

        public override object get_Value(PropertyProvider provider)
        {
            return m_accessor.get_Value(provider);
        }

        public override void set_Value(PropertyProvider provider, object value)
        {
            m_accessor.set_Value(provider, value);
        }

        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            m_accessor.CopyValue(source, target);
        }

        /// <summary>
        /// The template is writable only when the flag given at creation and the accessor's own
        /// Writeable are both true.
        /// </summary>
        public override bool Writeable
        {
            get { return m_writable & m_accessor.Writeable; }
        }

        /// <summary>
        /// DependsOn attributes are read from the reflected member when the accessor is a
        /// PropertyMemberTemplate, and otherwise from the accessor's class. Each attribute becomes
        /// one Dependency made from its Item and Group.
        /// </summary>
        public override Algebra.Dependency[] DependsFrom()
        {
            DependsOn[] deps;
            var pmt = m_accessor as PropertyMemberTemplate;
            if (pmt != null)
            {
                deps = pmt.MemberInfo.GetCustomAttributes<DependsOn>().ToArray();
            }
            else
            {
                deps = m_accessor.GetType().GetCustomAttributes<DependsOn>().ToArray();
            }

            if (deps == null) return null;
            else return deps.Select(x=>new Algebra.Dependency(x.Item,x.Group)).ToArray();
        }

        /// <summary>
        /// Returns the text of the InnerFormula attribute, found by the same member-or-class rule
        /// as DependsFrom. It is null when no such attribute is present.
        /// </summary>
        public string Formula
        {
            get
            {
                var pmt = m_accessor as PropertyMemberTemplate;
                if (pmt != null)
                {
                    return pmt.MemberInfo.GetCustomAttribute<InnerFormula>()?.Formula;
                }
                else
                {
                    return m_accessor.GetType().GetCustomAttribute<InnerFormula>()?.Formula;
                }

            }
        }
    }
    /// <summary>
    /// Keeps a second, typed reference to the same accessor so that CopyValue runs through
    /// IPropertyAccessor&lt;T&gt; instead of the untyped interface.
    /// </summary>
    internal class PropertyAccessorTemplate<T> : PropertyAccessorTemplate
    {
        protected readonly IPropertyAccessor<T> m_typed;

        public PropertyAccessorTemplate(string name, IPropertyAccessor<T> acc,bool writable, string xmlname = null)
            : base(name, acc, typeof(T), writable,xmlname)
        {
            m_typed = acc;

        }



        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            m_typed.CopyValue(source, target);
        }
    }
}
