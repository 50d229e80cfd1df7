// Named modification lists of a document (084 UWDocument: "AlleMassnahmen"), adding a plan
// sequence as a simulation alternative (055, 084) and the goal seek on a falling function (084 WACCData).
using System;
using System.Collections.Generic;
using System.Text;
using Evdavik.Documents;
using Evdavik.Properties;

namespace Evdavik.Aggr
{
    public static class Modification
    {
        /// <summary>Factories of named modification lists; Get builds the list for a document (null when none is registered or it is empty).</summary>
        public static class Register
        {
            static readonly Dictionary<string, Func<IReadonlyDoc, ModificationList>> s_factories =
                new Dictionary<string, Func<IReadonlyDoc, ModificationList>>(StringComparer.InvariantCultureIgnoreCase)
                {
                    [norlebex.Massnahmen.MN.AlleMassnahmen] = AlleMassnahmen
                };

            public static void Add(string name, Func<IReadonlyDoc, ModificationList> factory) => s_factories[name] = factory;

            public static ModificationList Get(string name, IReadonlyDoc doc)
            {
                if (!s_factories.TryGetValue(name, out var f)) return null;
                var ml = f(doc);
                return ml == null || ml.Count == 0 ? null : ml;
            }

            /// <summary>All measures of the document: their quota modification, the remaining costs in the first plan year only.</summary>
            static ModificationList AlleMassnahmen(IReadonlyDoc doc)
            {
                var ml = new ModificationList(norlebex.Massnahmen.MN.AlleMassnahmen);
                if (doc.Member.ContainsKey(norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION.ID))
                    ml.Add(doc.Get(norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION));
                if (doc.Member.ContainsKey(norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN.ID))
                    ml.Add(doc.Get(norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN), 0, 0);
                return ml;
            }
        }
    }

    public static partial class JASequenceExtension
    {
        /// <summary>Adds the plan years of a sequence as a new alternative of <paramref name="periods"/> simulated periods.</summary>
        public static void AddAlternative(Evdavik.Sim.SimSetup setup, int periods, teldarel.data.JASequence sequence) =>
            setup.AddAlternative(periods, sequence.AsArray1());
    }

    public static partial class ZielwertSuche
    {
        /// <summary>
        /// Goal seek for a target that falls with the variable: scans [start, max] in
        /// <paramref name="steps"/> steps for the interval where the target is crossed, then bisects
        /// it. Every evaluation is logged; the variable is left at the result. Outside the range
        /// the nearer bound is returned.
        /// </summary>
        public static double FindFallend(double start, double max, int steps, IVariable variable, ICompute compute, double target, StringBuilder log)
        {
            Func<double, double> f = x =>
            {
                variable.Variable = x;
                double y = compute.ComputeTarget(variable);
                log?.AppendFormat("x= {0} -> {1} \r\n", x, y);
                return y;
            };
            steps = Math.Max(1, steps);
            double lo = start, flo = f(lo);
            if (flo <= target) { variable.Variable = lo; return lo; }
            double step = (max - start) / steps, hi = lo, fhi = flo;
            for (int i = 1; i <= steps; i++)
            {
                hi = start + i * step;
                fhi = f(hi);
                if (fhi <= target) break;
                lo = hi; flo = fhi;
            }
            if (fhi > target) { variable.Variable = hi; return hi; }
            for (int i = 0; i < 100 && hi - lo > 1e-10 * Math.Max(1.0, Math.Abs(hi)); i++)
            {
                double mid = 0.5 * (lo + hi);
                if (f(mid) > target) lo = mid; else hi = mid;
            }
            double result = 0.5 * (lo + hi);
            variable.Variable = result;
            return result;
        }
    }
}
