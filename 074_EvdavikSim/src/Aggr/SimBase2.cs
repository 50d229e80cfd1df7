using System.Linq;
using Evdavik.Compiler;
using Evdavik.Properties;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
    /// <summary>
    /// The simulator the frames create (SimulationFrame.CreateSimulator): the debug-capable
    /// simulator of Evdavik.Sim that compiles the simulation template with the code generators of
    /// the effects into a class of namespace Evdavik.SimBody, and whose random polls come from the
    /// dispensers of its destiny. Business modules derive from it to supply their own loops or
    /// findings.
    /// </summary>
    public class SimBase2 : SimBaseDebug
    {
        public const string SimBodyNamespace = "Evdavik.SimBody";

        private Evdavik.Destiny.IPollProvider m_pollProvider;

        public SimBase2(SimSetup setup) : base(setup)
        {
        }

        protected override Evdavik.Destiny.IPollProvider PollProvider
            => m_pollProvider ?? (m_pollProvider = new Evdavik.Destiny.Destiny.DestinyPollProvider(m_destiny.GetDispenser()));

        /// <summary>
        /// Prepares the simulated period class: the simulation template plus everything the
        /// effects registered as code generators.
        /// </summary>
        /// <summary>
        /// Set by a frame (in its BeforeCompile handler) that compiles its own generated period
        /// class instead of SimPeriod (042 HoldingCurator); its first class gets the simulation
        /// template and the effects' code generators.
        /// </summary>
        public Evdavik.Algebra.Optimization.CodeCurator Curator { get; set; }

        protected override void OnBeforeCompile(Effect.Initializer ini)
        {
            base.OnBeforeCompile(ini);
            if (Curator != null && Curator.Compile)
            {
                var first = Curator.classes[0];
                if (first.template == null) first.template = m_SimTemplate;
                first.AddGenerator(first.template.GetTemplates().Where(x => x != null && !AccessorAttributes.Ignore(x)));
                first.AddGenerator(ini.CodeGenerators);
                m_preparecompile.Add(new PrepareCompiledTemplate(Curator.CreateEnv(Curator.defaultnamespace, Curator.classes), Curator.SimulationCompilerOptions()));
                return;
            }
            // no template analysis here to mark what effects add to: every writable amount gets an IAdd accessor (actions add to their positions)
            foreach (var t in m_SimTemplate.GetTemplates().Where(x => x != null && x.Writeable && x.DataType == typeof(double)))
                t.SetAttribute(AccessorAttributes.AddAttribute, true);
            var env = new CodeEnvironment(SimBodyNamespace);
            // the period class is of the simulation template's provider type (e.g. a Jahresabschluss, which the frames' OrgPeriodsToSimPeriods copy as such)
            var basetype = m_SimTemplate.ProviderType ?? typeof(PropertyProvider);
            if (basetype != typeof(PropertyProvider) && !string.IsNullOrEmpty(basetype.Assembly.Location))
                env.referencedassemblies.Add(basetype.Assembly.Location);
            var gc = new GeneratedClass("SimPeriod", basetype) { template = m_SimTemplate };
            // the cache collects its items before the members are written
            gc.AddSection(new CacheCodeSection());
            gc.AddSection(new MemberCodeSection());
            gc.AddSection(new AccessorCode());
            // formulas of the simulation template may read the previous year ("x[-1]") of period classes that know it (Vorjahr)
            if (basetype.GetProperty("Vorjahr") != null)
            {
                gc.AddSection(new VorjahresCode());
                gc.PrevPeriod = new PrevPeriod(true);
            }
            gc.AddGenerator(ini.CodeGenerators);
            env.classes.Add(gc);
            env.imports.Add("Evdavik.Properties");
            env.imports.Add("Evdavik.Sim");
            m_preparecompile.Add(new PrepareCompiledTemplate(env, new CompilerOptions { sourcename = "SimBody" }));
        }

        /// <summary>
        /// From now on the simulation works on the compiled template (periods, accessors).
        /// </summary>
        protected override void OnAfterCompile(Effect.Initializer ini)
        {
            var compiled = m_preparecompile[0].OptimizedTemplate;
            if (compiled != null)
            {
                m_SimTemplate = compiled;
                ini.ChangeTemplate(compiled);
            }
            base.OnAfterCompile(ini);
        }
    }
}
