/*
 * Generates, under the Member section, an override of SetJAManager whose whole body runs only for
 * a non-null manager and lets generators of the JAManager section add their code inside it.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Compiler
{
    public class JAManagerCodeSection : CodeSection
    {
        public const string SectionName = "JAManagerTemplate";
        public const string InnerJAManager = "JAManager";

        // temporal container
        public readonly HashSet<string> docmembers;

        public JAManagerCodeSection() : base()
        {
            Name = SectionName;
            docmembers = new HashSet<string>();
        }

        public override void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (ParentSection == "Member")
            {
                cp.BeginBlock(0, "public override void SetJAManager(teldarel.data.IJAManager manager, "
                    + "Jahresabschluss vorjahr, bool bIsFirstYear)");

                cp.BeginBlock(2, "if (manager!=null)");

                // The generated guards throw ArgumentException when manager.custom is null, when
                // it is not an IDocument, or when Template is not a CompiledTemplate; only after
                // all three pass is ct declared.
                cp.writer.WriteLine("if (manager.custom==null)");
                cp.writer.WriteLine("\tthrow new ArgumentException(\"custom JAManager=null\");");

                cp.writer.WriteLine("if (!(manager.custom is Evdavik.Documents.IDocument))");
                cp.writer.WriteLine("\tthrow new ArgumentException(\"JAManager.custom is not a Document\");");

                cp.writer.WriteLine("if (!(Template is CompiledTemplate))");
                cp.writer.WriteLine("\tthrow new ArgumentException(\"Template is not of Type CompiledTemplate\");");

                cp.writer.WriteLine("CompiledTemplate ct = Template as CompiledTemplate;");

                // Code from generators for the JAManager section is written after these checks,
                // inside the manager block, so it can use manager and ct.
                GenerateCode(InnerJAManager, generator, cp);

                cp.EndBlock(2);
                cp.EndBlock(0);
            }
        }
    }

}
