/*
 * Runtime template for a provider class produced by the compiler: TypedCompiledTemplate<T> creates
 * instances with new T(), and the static Create picks that generic type through reflection from a
 * compiled Type. It makes read-only copies of providers, preferring the generated
 * ICopyFrom.CopyFrom over a generic property-by-property copy. It also hands out complex property
 * sources from a name-keyed dictionary supplied at construction.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using Evdavik.Properties;
namespace Evdavik.Compiler
{
    [DebuggerDisplay("CompiledTemplate {Name}")]
    public class CompiledTemplate : ClassBasedTemplate, ITemplateWrapper
    {
        private readonly Dictionary<string, IComplexPropertyCreator> m_complexproperties;

        protected CompiledTemplate(string name, ProviderTemplate SourceTemplate, Type providerType, bool bReadonly, Dictionary<string, IComplexPropertyCreator> complex)
            : base(providerType, bReadonly, true)
        {
            Name = name;
            IsReadonly = bReadonly;
            this.SourceTemplate = SourceTemplate;
            m_complexproperties = complex;
            if (providerType == null)
                throw new ArgumentNullException("providerType");
            // Initialize runs last, after Name, IsReadonly, SourceTemplate and the complex
            // property map are set.
            Initialize();
        }

        public bool IsReadonly { get; }

        PropertyProvider ITemplateWrapper.CreateReadonlyCopy(PropertyProvider source)
        {
            PropertyProvider pp = base.CreateProvider(false);
            ICopyFrom cf = (pp as ICopyFrom);
            if (cf != null)
                cf.CopyFrom(source);
            else
            {
                // Without ICopyFrom, the fallback demands the exact ProviderType, not a subclass,
                // before copying what it can.
                if (pp.GetType() != ProviderType)
                    throw new InvalidOperationException("target not of type " + ProviderType.FullName);
                ClassBasedReadonlyTemplate.CopyWhatPossible(source, pp);
            }
            return pp;
        }

        public IComplexPropertyCreator FindComplexProperty(string name)
        {
            // Returns null both when no map was supplied and when the name is not in it.
            if (m_complexproperties == null)
                return null;
            IComplexPropertyCreator fcp;
            if (!m_complexproperties.TryGetValue(name, out fcp))
                return null;
            return fcp;
        }

        public IComplexPropertySource CreateComplexProperty(string name, object custom)
        {
            // A missing name yields null; every source that is created is initialized against this
            // template before it is returned.
            IComplexPropertySource ret = this.FindComplexProperty(name)?.CreateProperty(custom);
            ret?.Initialize(this);
            return ret;
        }

        public IComplexPropertySource SafeCreateComplexProperty(string name, object custom)
        {
            IComplexPropertySource ret = CreateComplexProperty(name, custom);
            if (ret == null)
                throw new InvalidOperationException("cannot find complex property for " + name);
            return ret;
        }

        public override string ToString()
        {
            return "CompiledTemplate " + this.Name;
        }

        /// <summary>
        /// t must satisfy TypedCompiledTemplate's constraints, a PropertyProvider with a
        /// parameterless constructor, or MakeGenericType throws. SourceTemplate must actually be a
        /// ProviderTemplate, since Invoke passes it to the constructor's ProviderTemplate
        /// parameter.
        /// </summary>
        public static CompiledTemplate Create(System.Type t, string name, IReadonlyTemplate SourceTemplate, bool bReadonly, Dictionary<string, IComplexPropertyCreator> complex)
        {
            return (CompiledTemplate)(typeof(TypedCompiledTemplate<>).MakeGenericType(t).
                GetConstructor(new[] { typeof(string), typeof(ProviderTemplate), typeof(bool), typeof(Dictionary<string, IComplexPropertyCreator>) }).
                Invoke(new object[] { name, SourceTemplate, bReadonly, complex }));
        }
    }

    public class TypedCompiledTemplate<T> : CompiledTemplate
        where T : PropertyProvider, new()
    {
        public TypedCompiledTemplate(string name, ProviderTemplate SourceTemplate, bool bReadonly, Dictionary<string, IComplexPropertyCreator> complex)
            : base(name, SourceTemplate, typeof(T), bReadonly, complex)
        {
        }

        /// <summary>
        /// Creates providers with a direct new T() instead of reflection.
        /// </summary>
        protected override PropertyProvider CreateProvider()
        {
            return new T();
        }
    }

}
