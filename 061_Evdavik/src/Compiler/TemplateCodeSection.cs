/*
 * Under the Member section, emits an OnTemplateChanged override that throws ArgumentException
 * unless Template is a CompiledTemplate, named by its full type name, and then writes the code of
 * generators for the Template section.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Compiler
{
    public class TemplateCodeSection : CodeSection
    {
        public const string SectionName = "Template";

        public TemplateCodeSection() : base()
        {
            Name = SectionName;
        }

        public override void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (ParentSection == "Member")
            {
                cp.BeginBlock(0, "protected override void OnTemplateChanged()");

                cp.writer.WriteLine("if (!(Template is " + typeof(CompiledTemplate).FullName + "))");
                cp.writer.WriteLine("\tthrow new ArgumentException(\"Template is not of Type CompiledTemplate\");");

                GenerateCode(Name, generator, cp);

                cp.EndBlock(0);
            }
        }
    }

}
