/*
 * Writes the generated class declaration and its member body: the base class name followed by
 * every registered interface, then the essential members from each generator. After that it writes
 * the nested code of every section with "Member" as parent section, which is the name the other
 * sections test for.
 */
using System.Collections.Generic;
using System.Linq;


namespace Evdavik.Compiler
{
    /// <summary>
    /// Basic Member generation
    /// </summary>
    
    public class MemberCodeSection : CodeSection
    {
        public const string SectionName = "Member";

        public MemberCodeSection()
            : base()
        {
            Name = SectionName;
        }

        /// <summary>
        /// As a nested section it writes nothing; its output comes from CreateNamespaceCode.
        /// </summary>
        public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
        }

        private void CreateNestedCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            cp.BeginRegion(2, "Essential Member");
            foreach (var cg in generator)
            {
                // Property templates flagged IgnoreMember get no member code. Any generator
                // failure is rethrown with the generator's text so the failing member can be
                // identified.
                if (cg is Properties.PropertyValueTemplate 
                    && ((Evdavik.Properties.PropertyValueTemplate)cg).IgnoreMember()) continue;
                try
                {
                    cg.GenerateCode(SectionName, cp);
                }
                catch (System.Exception ex)
                {
                    throw new System.InvalidOperationException("Member generation failed " + cg.ToString(), ex);
                }
            }
            cp.EndRegion(2);
        }

        public override void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter param)
        {
            // Interfaces must be registered before this runs, since they are read only once, here,
            // for the declaration.
            var basis = new[] { CodingParameter.TypeName(param.CurrentClass.baseclass) }
                .Concat(param.CurrentClass.Interfaces);
            param.BeginBlock(17, "public class " + param.CurrentClass.classname + " : " + string.Join(", ", basis));
            CreateNestedCode(param.CurrentClass.generators, param);
            foreach (var section in param.CurrentClass.Sections)
                section.CreateNestedCode(Name, param.CurrentClass.generators, param);
            param.EndBlock(17);
        }
    }
}
