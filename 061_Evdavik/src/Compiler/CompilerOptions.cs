/*
 * Holds compiler settings: flags defaulting to CompileOptimized, the source and assembly names,
 * and an AsProperty attribute id.
 */
using Evdavik.Algebra.Attributes;
using Evdavik.Properties;
namespace Evdavik.Compiler
{
    public class CompilerOptions
    {
        public static readonly AttrID<Prop, bool> AsPropertyAttribute = new AttrID<Prop, bool>("AsProperty");
        public CompilerFlags flags = CompilerFlags.CompileOptimized;
        public string sourcename;
        public string assemblyname;
    }
}
