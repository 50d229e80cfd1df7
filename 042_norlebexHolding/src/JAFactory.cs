using System.Collections.Generic;
using Evdavik.Compiler;

namespace teldarel.data
{
    /// <summary>
    /// Code environment for generated annual-statement classes (HoldingCurator.CreateEnv): the given
    /// classes in the namespace, with the imports their generated code uses.
    /// </summary>
    public static class JAFactory
    {
        public static CodeEnvironment CreateEnv(string classnamespace, IEnumerable<GeneratedClass> classes)
        {
            var env = new CodeEnvironment(classnamespace);
            env.imports.Add("Evdavik.Properties");
            env.imports.Add("Evdavik.Sim");
            env.imports.Add("teldarel.data");
            // the generated statements derive from the statement classes of teldarel.data
            env.referencedassemblies.Add(typeof(Jahresabschluss).Assembly.Location);
            env.classes.AddRange(classes);
            return env;
        }
    }
}
