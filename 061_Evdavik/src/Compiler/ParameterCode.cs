/*
 * Adds collection imports to the environment and, under the Member section, emits a private
 * _param_ property that casts JAManager.param to JAParameterClass. Generated code reading it
 * throws InvalidCastException when param holds another type.
 */
using System.Collections.Generic;

namespace Evdavik.Compiler
{
    public class ParameterCode : CodeSection
    {
        public const string SectionName = "Parameter";
        public ParameterCode() : base()
        {
            Name = SectionName;
        }

        public override void RegisterEnvironment(CodingParameter cp)
        {
            cp.env.imports.Add("Evdavik.Algebra.Collections");
            cp.env.imports.Add("Evdavik.Collections");
        }

        public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (parentSection == "Member")
            {
                cp.BeginRegion(3, SectionName);
                cp.writer.WriteLine("private Evdavik.Generated.Param.JAParameterClass _param_ { get { return (Evdavik.Generated.Param.JAParameterClass)JAManager.param; }}");
                cp.EndRegion(3);
            }
        }
    }
}
