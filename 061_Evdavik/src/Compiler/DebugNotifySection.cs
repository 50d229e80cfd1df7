/*
 * Under the Member section, and only when the CodingParameter has Notify set, gives the generated
 * class a NotifyPropertyAccess event and an OnNotify helper that raises it with the key and access
 * style. RegisterEnvironment adds IDebugNotify under the same condition, so the interface and its
 * members appear together.
 */
using System.Collections.Generic;
using Evdavik.Properties;
namespace Evdavik.Compiler
{
    public class DebugNotifySection : CodeSection
    {
        public const string SectionName = "DebugNotify";

        public DebugNotifySection()
            : base()
        {
            Name = SectionName;
        }

        public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (cp.Notify && parentSection == "Member")
            {
                cp.writer.WriteLine("public event PropertyAccessDelegate NotifyPropertyAccess;");
                cp.writer.WriteLine("private void OnNotify(string key, DebugAccessStyle access)");
                cp.writer.WriteLine("{ if (NotifyPropertyAccess!=null) NotifyPropertyAccess(this, key, access); }");
            }
        }

        public override void RegisterEnvironment(CodingParameter cp)
        {
            if (cp.Notify)
                cp.CurrentClass.AddInterface<IDebugNotify>(true);
        }
    }
}
