/*
 * Configures the code generator for the holding simulation. It declares a generated period class
 * Jahresabschluss based on Planjahr, with sections for members, copying, accessors and the summing
 * methods of AddFromCodeSection. That class is linked through a param relation to a generated
 * JAParam class built from the global parameter template. The risk-factor classes that RFCode
 * derives from the destiny definition and rfcode are added last.
 */
using System.Linq;
using Evdavik;
using Evdavik.Destiny;
using Evdavik.Compiler;
using Evdavik.Algebra;
using Evdavik.Algebra.Optimization;
using Evdavik.Services;
using teldarel.data;
using Evdavik.Aggr;
using norlebex.Risikofaktor;

namespace norlebex.Holding
{
    public class HoldingCurator : CodeCurator
    {
        public HoldingCurator(IDestinyDefinition destiny, string rfcode)
        {
            CreateEnv = JAFactory.CreateEnv;
            defaultnamespace = "Evdavik.Generated.Optimized";
            var jahab = new GeneratedClass("Jahresabschluss", typeof(Planjahr));
            jahab.AddSection(new CacheCodeSection());
            jahab.AddSection(new MemberCodeSection());
            jahab.AddSection(new CopyFromCodeSection() { DefaultConstructorThrowsException = false });
            jahab.AddSection(new DebugNotifySection());
            jahab.AddSection(new VorjahresCode());
            jahab.AddSection(new AccessorCode());
            jahab.AddSection(new AddFromCodeSection());
            jahab.PrevPeriod = new PrevPeriod(true);
            var rs = new RelationSection();
            rs.AddTarget(new RelationTarget("param", "_param_", "JAParam", true));
            jahab.AddSection(rs);
            classes.Add(jahab);

            var jap = new GeneratedClass("JAParam", typeof(object));
            jap.AddSection(new MemberCodeSection());
            jap.AddSection(new CopyFromCodeSection());
            jap.template = Central.Instance.GlobalTemplates().parametertemplate.SourceTemplate;
            // Takes every parameter template entry except null ones and InitializeDefault as
            // JAParam members.
            jap.AddGenerator(from x in jap.template.GetTemplates() where x != null && x.Name != "InitializeDefault" select x);
            classes.Add(jap);

            OptFunctions = new OptFunctions();
            OptFunctions.Add(new OptFunction()
            {
                Optimize = OptimizeSynonyms2.InlineParamaterToRelation,
            }, order.UnimportantForBlockAccess);

            // Destiny classes are added after both, so classes lists Jahresabschluss and JAParam
            // first.
            foreach (var item in RFCode.DestinyClasses(destiny, jahab, rfcode))
            {
                classes.Add(item);
            }
        }

        public override CompilerOptions SimulationCompilerOptions()
        {
            return base.SimulationCompilerOptions();
        }

        public override bool Compile
        {
            get
            {
                // Compilation is always on for this curator.
                return true;
            }
        }
    }
}
