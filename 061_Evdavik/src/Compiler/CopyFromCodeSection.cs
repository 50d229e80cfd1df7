/*
 * Code section that, under the Member section, generates the ICopyFrom implementation of a class:
 * CopyFrom, CopyDoubleFrom, CanFastCopy and the template copier machinery from
 * CodedTemplateWrapper. Known source classes are copied by casting and direct property assignment,
 * and any other source goes through a TemplateCopier looked up by the source's template. Source
 * classes and their assemblies are collected through AddCopyFromClass. RegisterEnvironment must
 * run before CreateNestedCode, because it records the template used for foreign classes and adds
 * the collected assemblies as references.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
    public class CopyFromCodeSection : CodeSection
    {
        public const string SectionName = "CopyFrom";

        public CopyFromCodeSection()
            : base()
        {
            Name = SectionName;
        }

        public bool DefaultConstructorThrowsException { get; set; } = true;
        public bool IncludeAlternativeConstructor { get; set; } = true;

        public void AddCopyFromClass(string classname)
        {
            m_sourceClass.Add(classname);
        }
        /// <summary>
        /// The type's assembly must have a file location. RegisterEnvironment adds that location to
        /// the referenced assemblies, so this overload has to be called before RegisterEnvironment
        /// for the reference to appear.
        /// </summary>
        public void AddCopyFromClass(Type sourceType)
        {
            m_sourceClass.Add(sourceType.FullName);
            if (String.IsNullOrEmpty(sourceType.Assembly.Location))
                throw new NotSupportedException("Type " + sourceType.Name + " is probably defined in an in-memory assembly");
            m_sourceAssembly.Add(sourceType.Assembly.Location);
        }

        /// <summary>
        /// Class template captured in RegisterEnvironment; CreateCopyByCasting reads its
        /// SourceTemplate for classes other than the current one.
        /// </summary>
        IReadonlyTemplate t;

        public override void RegisterEnvironment(CodingParameter cp)
        {
            // listed even where the base class implements it (040 Jahresabschluss): the explicit members below re-implement it
            cp.CurrentClass.AddInterface<ICopyFrom>(false);
            t = cp.CurrentClass.template;
            foreach (var s in m_sourceAssembly)
                cp.env.referencedassemblies.Add(s);
            cp.env.imports.Add("Evdavik.Algebra.Collections");
            cp.env.imports.Add("Evdavik.Collections");
        }

        private readonly HashSet<string> m_sourceClass = new HashSet<string>();
        /// <summary>
        /// Assembly paths compare case-insensitively, so the same path added with different casing
        /// is referenced once.
        /// </summary>
        private readonly HashSet<string> m_sourceAssembly = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
        public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (parentSection == "Member")
            {
                cp.BeginRegion(3, SectionName);
                // Only writeable properties that are neither steady constants nor ignored are
                // copied, and this same list feeds CopyFrom, CopyDoubleFrom and the template
                // copier.
                var list = generator.OfType<PropertyValueTemplate>()
                    .Where(pvt=>pvt.Writeable && !pvt.SteadyConstant() && !pvt.Ignore()).ToList();
                // Adding the class itself lets a provider of the same class take the casting path,
                // which assigns properties directly.
                if (cp.CurrentClass.IsPropertyProvider)
                    AddCopyFromClass(cp.CurrentClass.classname);
                CreateCopyFrom(list, cp);
                CreateCopyDoubleFrom(list, cp);
                cp.BeginBlock(4, "bool ICopyFrom.CanFastCopy(Type source)");
                if (m_sourceClass.Any())
                    cp.writer.WriteLine("return {0};", string.Join(" || ", m_sourceClass.Select(x=>"(source==typeof(" + x + "))")));
                else
                    cp.writer.WriteLine("return false;");
                cp.EndBlock(4);

                var wrapper = new CodedTemplateWrapper()
                {
                    DefaultConstructorThrowsException = this.DefaultConstructorThrowsException,
                    IncludeAlternativeConstructor = this.IncludeAlternativeConstructor,
                };
                wrapper.CreateTemplateCopier(list, cp);
                wrapper.StaticDictionary(cp);
                wrapper.Initializer(cp);

                cp.EndRegion(3);
            }
        }

        protected void CreateCopyFrom(IEnumerable<PropertyValueTemplate> generator, CodingParameter cp)
        {
            cp.BeginBlock(5, "void ICopyFrom.CopyFrom(PropertyProvider source)");
            CreateCopy(generator, cp);
            cp.EndBlock(5);
        }

        protected void CreateCopyDoubleFrom(IEnumerable<PropertyValueTemplate> list, CodingParameter cp)
        {
            cp.BeginBlock(10, "void ICopyFrom.CopyDoubleFrom(PropertyProvider source)");
            // Only properties whose DataType is exactly double are copied here, using the same
            // cast-or-copier logic as CopyFrom.
            CreateCopy(list.Where(x => x.DataType == typeof(double)), cp);
            cp.EndBlock(10);
        }

        protected void CreateCopy(IEnumerable<PropertyValueTemplate> generator, CodingParameter cp)
        {
            // With sources A and B this emits "if (source is A) {...} else if (source is B) {...}
            // else {...copier...}". With no sources, only the copier code is written, unwrapped.
            if (m_sourceClass.Count > 0)
            {
                bool first = true;
                foreach (var className in m_sourceClass)
                {
                    cp.BeginBlock(6, (first ? String.Empty : "else ") + "if (source is " + className + ")");
                    CreateCopyByCasting(generator, cp, className);
                    cp.EndBlock(6);
                    first = false;
                }
                cp.BeginBlock(7, "else");
            }
            CreateCopyByTemplateCopier(generator, cp);
            if (m_sourceClass.Count > 0)
                cp.EndBlock(7);
        }

        protected void CreateCopyByCasting(IEnumerable<PropertyValueTemplate> list, CodingParameter cp, string classname)
        {
            cp.writer.WriteLine("{0} src = ({0})source;", classname);
            if (classname == cp.CurrentClass.classname)
            {
                foreach (var section in list)
                {
                    var init = section.GetAttribute<string>(AccessorAttributes.InitializeAttribute);
                    if (String.IsNullOrEmpty(init))
                        cp.writer.WriteLine("this.{0}=src.{0};", section.Name);
                }
            }
            else
            {
                // For a foreign class, each read gets the suffix returned by the calling
                // convention of the template's source template, appended after src.Name.
                var call = new FileGenerator.TemplateCallingConventions(t.SourceTemplate);
                foreach (var section in list)
                {
                    var init = section.GetAttribute<string>(AccessorAttributes.InitializeAttribute);
                    if (String.IsNullOrEmpty(init))
                        cp.writer.WriteLine("this.{0}=src.{0}{1};", section.Name, call.Convention(section.Name));
                }
            }
        }

        protected void CreateCopyByTemplateCopier(IEnumerable<PropertyValueTemplate> list, CodingParameter cp)
        {
            cp.writer.WriteLine("System.Diagnostics.Debug.WriteLine(string.Format(\"Copying via TemplateCopier from {0} to {1}\",source.GetType().FullName, this.GetType().FullName));");
            // The key is the source provider's template, not this class's template. The names
            // TemplateCopier and m_copier match the default WrapperClass and DictionaryVariable
            // that CodedTemplateWrapper writes.
            cp.writer.WriteLine("TemplateCopier tc = m_copier[source.Template];");
            cp.writer.WriteLine("tc.Copy(source, this);");
            cp.writer.WriteLine();
            if (list.Any(pvt=>!string.IsNullOrEmpty(pvt.GetAttribute<string>(AccessorAttributes.InitializeAttribute))))
                throw new NotImplementedException();
        }


    }
}
