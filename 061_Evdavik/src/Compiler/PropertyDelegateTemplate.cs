/*
 * Supplies complex properties whose double value comes from an external function of a
 * PropertyProvider, and the template that compiles such a property into generated code.
 * DelegatePropertyCreator wraps a static delegate and hands itself out as the source.
 * InitializedPropertyCreator gives each created property its own cloned function, which can be
 * initialized against a ProviderTemplate. PropertyComplexTemplate declares a private Complex_
 * field and a method calling its GetValue, fills the field in the Template section through
 * CreateComplexProperty, and refuses direct reads and writes through the template.
 */
using System;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
	public class DelegatePropertyCreator : IComplexPropertyCreator, IComplexPropertySource
	{
        readonly PropertyDelegateTemplate.ExternalFunction function;

        public DelegatePropertyCreator(PropertyDelegateTemplate.ExternalFunction function)
        {
            if (function == null)
                throw new ArgumentNullException("function");

            // A delegate bound to an instance has a non-null Target, so only static methods pass.
            if (function.Target != null)
                throw new ArgumentException("not a static function " + function.Method);

            this.function = function;
        }

        public IComplexPropertySource CreateProperty(object custom)
        {
            // The same instance serves every property and ignores custom; its only field is the
            // static function.
            return this;
        }
        public bool IsIndependent
        {
            get { throw new NotSupportedException(); }
        }

        public double GetValue(PropertyProvider p)
        {
            return function(p);
        }

        public void Initialize(ProviderTemplate t)
        {
        }
    }

    public class InitializedPropertySource : IComplexPropertySource
    {
        private readonly InitializedExternalFunction function;

        public InitializedPropertySource(InitializedExternalFunction function)
        {
            this.function = function;
        }

        public bool IsIndependent
        {
            get { throw new NotSupportedException(); }
        }

        public double GetValue(PropertyProvider p)
        {
            return function.ExternalFunction(p);
        }


        public void Initialize(ProviderTemplate t)
        {
            function.Initialize(t);
        }
    
    }

    public class InitializedPropertyCreator : IComplexPropertyCreator
    {
        private readonly InitializedExternalFunction function;


        public InitializedPropertyCreator(InitializedExternalFunction function)
        {
            this.function = function;
        }

        public IComplexPropertySource CreateProperty(object custom)
        {
            // Each call clones the function, so every created source gets its own object to
            // initialize.
            return new InitializedPropertySource(function.Clone());
        }

        public bool IsIndependent
        {
            get { throw new NotSupportedException(); }
        }
    }

    public class PropertyComplexTemplate : PropertyValueTemplate
    {
        protected IComplexPropertyCreator m_creator;
        public PropertyComplexTemplate(string name, IComplexPropertyCreator creator) : base(name, null)
        {
            m_creator = creator;
        }

        public IComplexPropertyCreator Creator { get { return m_creator; } }
        public override object get_Value(PropertyProvider obj)
        {
            throw new InvalidOperationException("Cannot read value of " + m_name + " through the template");
        }

        public override void set_Value(PropertyProvider obj, object value)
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

        public override Type DataType
        {
            get { return typeof(Double); }
        }

        public override string ToCodeString(Algebra.Formatter.LanguageFormatter language, ICodeCalling cc)
        {
            return "Complex_" + Name + ".GetValue(this)";
        }

        public Algebra.Dependency[] Dependencies { get; set; }

        public override Algebra.Dependency[] DependsFrom()
        {
          return Dependencies;
        }

        /// <summary>
        /// Setting Dependencies turns the result from NonConst into Depends; a null array, the
        /// default, keeps it NonConst.
        /// </summary>
        public override ConstResult IsConst()
        {
          if (Dependencies != null)
            return ConstResult.Depends;

          return ConstResult.NonConst;
        }

        public override void RegisterEnvironment(CodingParameter cp)
        {
            base.RegisterEnvironment(cp);

            cp.CurrentClass.AddSectionIfNotPresent("Template", () => new Evdavik.Compiler.TemplateCodeSection());

            // The two local assembly references are added only when AddSectionIfNotPresent returns
            // true for the JAManagerTemplate section.
            if (cp.CurrentClass.AddSectionIfNotPresent("JAManagerTemplate", () => new JAManagerCodeSection()))
            {
                cp.env.referencedassemblies.Add(CodeEnvironment.LocalDll("Evdavik.Documents.Dll"));
                cp.env.referencedassemblies.Add(CodeEnvironment.LocalDll("Evdavik.Algebra.dll"));
            }
        }

        public override CompiledMemberType CompiledMemberType()
        {
            // Reported as a method so that TemplateCallingConventions appends "()" to references,
            // matching the generated Name() method.
            return Evdavik.Compiler.CompiledMemberType.method;
        }

        public override void GenerateCode(string section, CodingParameter cp)
        {
            if (section == "Template")
            {
                // Emits an assignment that fills the Complex_ field at template setup; the
                // property is looked up by m_name, while the field uses Name.
                cp.writer.WriteLine("Complex_" + Name + " = ((CompiledTemplate)Template).CreateComplexProperty(\"" + m_name + "\", null);");
            }
            else if (section == "Member")
            {
                // DataType is always Double, which is primitive, so a lock variable is declared
                // whenever TryLocking is set.
                if (cp.TryLocking && this.DataType.IsPrimitive)
                    cp.GroupLock.CreateLockVariable(cp, Name, CodeTypeName);

                cp.writer.WriteLine("private IComplexPropertySource Complex_" + Name + ";");
                cp.writer.WriteLine(CodeModifier  + " double " + Name + "() { return Complex_" + Name + ".GetValue(this); }");
            }

        }
    }
}
