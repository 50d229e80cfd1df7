/*
 * Generates, as C# source text, a nested copier class that copies a template's properties from a
 * PropertyProvider into the class being generated. It can also generate a subclass that makes the
 * opposite accessor choice, a static dictionary of copiers keyed by ProviderTemplate, and the
 * ICopyFrom.InitializeCopy method that fills that dictionary. CreateTemplateCopier,
 * StaticDictionary and Initializer all write through the same CodingParameter, so calling them in
 * that order puts the classes before the dictionary and initializer that name them. The two
 * boolean properties decide which generated class reads with SafeAccessorOf and which one guards
 * each copy with a null check.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
    public class CodedTemplateWrapper
    {
        public string WrapperClass = "TemplateCopier";
        public string DictionaryVariable = "m_copier";
        public bool DefaultConstructorThrowsException { get; set; } = true;
        public bool IncludeAlternativeConstructor { get; set; } = true;
        /// <summary>
        /// Applied to the generated field names and target property names but not to the quoted
        /// name passed to the accessor lookup. For example, a casing that lowercases the first
        /// letter turns Amount into field amount and target.amount, while the lookup still reads
        /// t.SafeAccessorOf&lt;double&gt;("Amount").
        /// </summary>
        public Func<string, string> CasingFunction { get; set; } = x=>x;

        /// <summary>
        /// The base copier uses DefaultAccessor and the Unsafe subclass uses AlternativeAccessor,
        /// so the two classes always read through different accessor methods.
        /// </summary>
        private string DefaultAccessor
        { get { return DefaultConstructorThrowsException ? "SafeAccessorOf" : "AccessorOf"; } }
        private string AlternativeAccessor
        { get { return DefaultConstructorThrowsException ? "AccessorOf" : "SafeAccessorOf"; } }

        public void CreateTemplateCopier(IEnumerable<PropertyValueTemplate> list, CodingParameter cp)
        {
            cp.BeginBlock(6, "private class " + WrapperClass);
            cp.writer.WriteLine("protected string m_template;");
            var regular = list.Where(x => String.IsNullOrEmpty(x.GetAttribute<string>(AccessorAttributes.InitializeAttribute))).ToList();
            foreach (var sec in regular)
                cp.writer.WriteLine("protected {2}<{1}> {0};", CasingFunction(sec.Name), sec.CodeTypeName, "IPropertyAccessor");
            cp.writer.WriteLine();
            if (list.Any(pvt=>!string.IsNullOrEmpty(pvt.GetAttribute<string>(AccessorAttributes.InitializeAttribute))))
                throw new NotImplementedException();

            cp.writer.WriteLine("protected " + WrapperClass + "() { }");
            cp.BeginBlock(105, "public " + WrapperClass + "(ProviderTemplate t)");
            cp.writer.WriteLine("m_template = t.Name;");
            foreach (var sec in regular)
                cp.writer.WriteLine("{0} = t.{2}<{1}>(\"{3}\");", CasingFunction(sec.Name), sec.CodeTypeName, DefaultAccessor, sec.Name);
            cp.EndBlock(105);

            cp.BeginBlock(108, "public virtual void Copy(PropertyProvider src, " + cp.CurrentClass.classname + " target)");
            // When DefaultConstructorThrowsException is true, the base class reads with
            // SafeAccessorOf and copies unguarded. When it is false, the base class reads with
            // AccessorOf and each line becomes "if (x != null) target.x = x[src];". The Unsafe
            // subclass below takes the opposite branch in both places.
            string format = DefaultConstructorThrowsException ? string.Empty : "if ({0} != null) ";
            foreach (var sec in regular)
                cp.writer.WriteLine(format + "target.{0} = {0}[src];", CasingFunction(sec.Name));
            cp.EndBlock(108);

            cp.BeginBlock(107, "public override string ToString()");
            cp.writer.WriteLine("return \"" + WrapperClass + " for \" + m_template;");
            cp.EndBlock(107);

            cp.EndBlock(6);

            if (IncludeAlternativeConstructor)
            {
                cp.BeginBlock(6, "private class " + WrapperClass + "Unsafe : " + WrapperClass);
                cp.writer.WriteLine();
                if (list.Any(pvt=>!string.IsNullOrEmpty(pvt.GetAttribute<string>(AccessorAttributes.InitializeAttribute))))
                    throw new NotImplementedException();

                // The subclass calls the protected parameterless base constructor, so it fills
                // m_template and every accessor field itself.
                cp.BeginBlock(105, "public " + WrapperClass + "Unsafe(ProviderTemplate t) : base()");
                cp.writer.WriteLine("m_template = t.Name;");
                foreach (var sec in regular)
                    cp.writer.WriteLine("{0} = t.{2}<{1}>(\"{3}\");", CasingFunction(sec.Name), sec.CodeTypeName, AlternativeAccessor, sec.Name);
                cp.EndBlock(105);

                cp.BeginBlock(108, "public override void Copy(PropertyProvider src, " + cp.CurrentClass.classname + " target)");
                format = DefaultConstructorThrowsException ? "if ({0} != null) " : string.Empty;
                foreach (var sec in regular)
                    cp.writer.WriteLine(format + "target.{0} = {0}[src];", CasingFunction(sec.Name));
                cp.EndBlock(108);

                cp.BeginBlock(107, "public override string ToString()");
                cp.writer.WriteLine("return \"" + WrapperClass + "Unsafe for \" + m_template;");
                cp.EndBlock(107);

                cp.EndBlock(6);
            }
        }

        public void StaticDictionary(CodingParameter cp)
        {
            // The factory lambda always builds the base copier class for a template, whereas
            // Initializer adds entries explicitly and chooses the class by bSave.
            cp.writer.WriteLine(
                "private static ShortAutoDictionary<ProviderTemplate, " + WrapperClass + "> " +
                DictionaryVariable + " = \r\n" +
                "                        new ShortAutoDictionary<ProviderTemplate, " + WrapperClass + ">(T => new " + WrapperClass + "(T));");
        }

        public void Initializer(CodingParameter cp)
        {
            cp.BeginBlock(5, "void ICopyFrom.InitializeCopy(ProviderTemplate Template, bool bSave)");
            // bSave always selects the class that reads with SafeAccessorOf: with the default true
            // flag that is the base class, and with false it is the Unsafe subclass.
            if (DefaultConstructorThrowsException)
                cp.writer.WriteLine(DictionaryVariable + ".Add(Template, bSave ? new " + WrapperClass + "(Template) : new " + WrapperClass + "Unsafe(Template));");
            else
                cp.writer.WriteLine(DictionaryVariable + ".Add(Template, bSave ? new " + WrapperClass + "Unsafe(Template) : new " + WrapperClass + "(Template));");
            cp.EndBlock(5);
        }
    }
}
