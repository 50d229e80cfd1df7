/*
 * Defines a read-only double property whose value comes from calling an ExternalFunction delegate
 * on the provider. Reads call the delegate, while writes and copies throw
 * InvalidOperationException. For code generation, RegisterEnvironment makes sure a "Template"
 * section exists. GenerateCode then writes into it a line that fetches the delegate by name from
 * the compiled template. Into "Member" it writes the delegate field and a double method that
 * invokes it, and it records Method in cp.delegates under the same name.
 */
using System;
using System.Collections.Generic;
using Evdavik.Compiler;
using Evdavik.Algebra.Collections;
using Evdavik.Properties;
namespace Evdavik.Properties
{
    public class PropertyDelegateTemplate : PropertyValueTemplate
    {
        public delegate double ExternalFunction( PropertyProvider obj);
        public ExternalFunction Method { get; protected set; }

        /// <summary>
        /// The bool parameter only selects this overload. It skips the Target check, so
        /// instance-bound delegates are accepted here.
        /// </summary>
        public PropertyDelegateTemplate(string name, ExternalFunction method, bool dummy)
            : base(name, null)
        {
            Method = method;
        }
        /// <summary>
        /// Rejects delegates bound to an instance: a non-null Target throws
        /// InvalidOperationException.
        /// </summary>
        public PropertyDelegateTemplate(string name, ExternalFunction method)
            : base(name, null)
        {
            if (method.Target != null)
            {
                throw new InvalidOperationException("Method has to be static");

            }
            Method = method;
        }

        #region ITemplate Members

        public override Algebra.Dependency[] DependsFrom()
        {
            return Dependencies;
        }

        /// <summary>
        /// Setting Dependencies makes the value depend on them. Without them it is treated as never
        /// constant.
        /// </summary>
        public override ConstResult IsConst()
        {
            if (Dependencies != null) return ConstResult.Depends;
            return ConstResult.NonConst;
        }

        public override Type DataType
        {
            get { return typeof(double); }
        }

        #endregion

        #region IPropertyAccessor<double> Members

        public override object get_Value(PropertyProvider provider)
        {
            return Method(provider);
        }

        public override void set_Value(PropertyProvider provider, object value)
        {
            throw new InvalidOperationException("Cannot write value of " + m_name);
        }

        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            throw new InvalidOperationException("Cannot write value of " + m_name);
        }

        public override bool Writeable
        {
            get { return false; }
        }

        #endregion
        public Algebra.Dependency[] Dependencies
        {
            get;
            set;
        }

        #region ICreateCode Members
        /// <summary>
        /// Adds the "Template" section when it is missing, because GenerateCode writes the delegate
        /// lookup line there.
        /// </summary>
        public override void RegisterEnvironment(CodingParameter cp)
        {

            base.RegisterEnvironment(cp);
            cp.CurrentClass.AddSectionIfNotPresent("Template", () => new TemplateCodeSection());





        }
        public override CompiledMemberType CompiledMemberType()
        {
            return Compiler.CompiledMemberType.method;
        }
        /// <summary>
        /// For Name "Area", the member part declares "private ...ExternalFunction m_Area;" and a
        /// method "CodeModifier double Area()" whose body returns "(double)m_Area.Invoke(this)".
        /// When TryLocking is set and the group lock creates a lock variable, the body is written
        /// by CreateLockGet around that same invoke expression instead.
        /// </summary>
        public override void GenerateCode(string section, CodingParameter cp)
        {
            if (section == "Template")
            {
                cp.writer.WriteLine("m_{0} = (Evdavik.Properties.PropertyDelegateTemplate.ExternalFunction)((Evdavik.Compiler.CompiledTemplate)Template).FindDelegate(\"{0}\");", m_name);
            }
            if (section == "Member")
            {
                bool locking = cp.TryLocking &&  DataType.IsPrimitive && cp.GroupLock.CreateLockVariable(cp, Name, CodeTypeName);
                cp.writer.WriteLine("private Evdavik.Properties.PropertyDelegateTemplate.ExternalFunction m_{0};", Name);
                cp.BeginBlock(98, CodeModifier + " double " + Name + "()");
                cp.delegates.Add(Name, new DelegatePropertyCreator(Method));
                if (locking)
                {
                    cp.GroupLock.CreateLockGet(cp, Name, "m_" + Name + ".Invoke(this)", CodeTypeName, new List<string>());
                }
                else
                { 
                cp.writer.WriteLine("return (double)m_{0}.Invoke(this);", Name);
                }
                cp.EndBlock(98);
            }
        }

        #endregion
    }
}
