/*
 * Prepares generated classes for compilation: the constructor checks them, wraps each class's
 * template when ReadOnly is set, sets up default generators and produces the C# source through
 * FileGenerator. Generate adds that source to a ProjectCompiler. After compilation,
 * CompiledTemplate turns the compiled type of the first class into a CompiledTemplate and stores
 * it in OptimizedTemplate. SingleTemplate runs this for one class with its own compiler, while
 * CompilePrepared compiles many prepared sets into one assembly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
    public class PrepareCompiledTemplate
    {
        private readonly GeneratedClass[] SourceTemplates;
        private readonly bool Readonly;
        private readonly string FullClassName;
        private readonly Dictionary<string, IComplexPropertyCreator> m_complex;
        private readonly string sourcename;
        public readonly IEnumerable<string> ReferencedAssemblies;
        public readonly CompilerFlags Flags;
        public string Source { get; }

        public PrepareCompiledTemplate(CodeEnvironment env, IEnumerable<GeneratedClass> gcs, CompilerOptions options)
        {
            if (env == null)
                throw new ArgumentNullException("env");
            if (options == null)
                throw new ArgumentNullException("options");

            Readonly = (options.flags & CompilerFlags.ReadOnly) != 0;
            sourcename = options.sourcename;
            SourceTemplates = gcs.ToArray();
            bool first = true;
            foreach (var gc in SourceTemplates)
            {
                // Only the first class names the type looked up after compilation; later classes
                // are checked and prepared but get no template of their own.
                if (first)
                {
                    FullClassName = env.classnamespace + "." + gc.classname;
                    first = false;
                }
                if (gc.template == null)
                    throw new ArgumentNullException("sourceTemplate of GeneratedClass");
                if (!env.classes.Contains(gc))
                    throw new ArgumentNullException("gc not part of env.classes");
                // The template is replaced on the GeneratedClass itself before FileGenerator is
                // created, so SourceTemplate and CompiledTemplate later read the wrapped one.
                if (Readonly)
                    gc.template = new ReadonlyTemplate((ProviderTemplate)gc.template, gc.baseclass);
                gc.DefaultGenerators();
            }

            var generator = new FileGenerator(env, options);
            Source = generator.Generate();
            // Complex properties found during generation are kept and passed to the
            // CompiledTemplate built after compilation.
            m_complex = generator.ComplexProperties;
            ReferencedAssemblies = env.referencedassemblies.ToArray();
            Flags = options.flags;
        }

        public PrepareCompiledTemplate(CodeEnvironment env, CompilerOptions options)
            : this(env, env.classes.Take(1), options)
        {
        }

        public void Generate(ProjectCompiler pc)
        {
            pc.AddSource(new CompilationFile(sourcename, Source));
        }

        public CompiledTemplate CompiledTemplate(CompilationResults CompilationResults)
        {
            var gc = this.SourceTemplates[0];
            // The template is named "Generated." plus the class name, for example
            // Generated.Balance for class Balance. PostCompilationAction sees it before it is
            // stored and returned.
            var t = Evdavik.Compiler.CompiledTemplate.Create(CompilationResults.GetType(FullClassName),
                "Generated." + gc.classname, gc.template, this.Readonly, m_complex);
            if (gc.PostCompilationAction != null)
                gc.PostCompilationAction(t);
            OptimizedTemplate = t;
            return t;
        }

        public CompiledTemplate OptimizedTemplate { get; private set; }
        public IReadonlyTemplate SourceTemplate { get { return SourceTemplates[0].template; } }

        /// <summary>
        /// Compiles a single template 
        /// </summary>
        /// <param name="env"></param>
        /// <param name="options"></param>
        /// <returns></returns>
        public static CompiledTemplate SingleTemplate(CodeEnvironment env, CompilerOptions options)
        {
            var p = new PrepareCompiledTemplate(env, env.classes.Take(1), options);
            var compiler = new ProjectCompiler(new CompilationOptions
            { ReferencedAssemblies = env.referencedassemblies.ToArray(), AssemblyName = options.assemblyname, Flags = options.flags } );
            p.Generate(compiler);
            var results = compiler.Generate();
            return p.CompiledTemplate(results);
        }

        public static void CompilePrepared(IEnumerable<PrepareCompiledTemplate> prepared)
        {
            // Flags come from the first entry only, and referenced assemblies are the
            // case-insensitive union of all entries. All sources share one results object, from
            // which each entry builds its own template.
            var compiler = new ProjectCompiler(new CompilationOptions
            {
                Flags = prepared.First().Flags,
                ReferencedAssemblies = prepared.SelectMany(x=>x.ReferencedAssemblies).Distinct(StringComparer.InvariantCultureIgnoreCase).ToArray(),
            });
            foreach (var p in prepared)
                p.Generate(compiler);
            var results = compiler.Generate();
            foreach (var p in prepared)
                p.CompiledTemplate(results);
        }

    }
}
