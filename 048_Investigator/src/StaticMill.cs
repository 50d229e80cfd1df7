/*
 * Extension helpers that turn a mill's workflow into a parameter scheme. CreateScheme builds the
 * mill's workflow, registers its outputs, recurses into each nested mill, then links every direct
 * output to the flattened input list from AllInput. Each GetWorkflow call starts from a new empty
 * Workflow.
 */
using System.Collections.Generic;
using System.Linq;

namespace Investigator
{
    public static class StaticMill
    {
        public static string Description(IDescription d, DescriptionType type)
        {
            var r = new List<string>();
            d.Description(type, r);
            // Lines are joined with CRLF; an empty list gives an empty string.
            return string.Join("\r\n", r.ToArray());
        }
        public static Workflow GetWorkflow(this IMill mill, Supplys supply)
        {
            var input = new Workflow();
            mill.GetWorkflow(input, supply);
            return input;
        }
        public static IScheme CreateScheme(this IMill mill,  Supplys supply)
        {
            var scheme = new ParameterScheme();
            CreateScheme(mill, scheme, supply);
            return scheme;
        }
        public static void CreateScheme(this IMill mill, IScheme scheme,  Supplys supply)
        {
            Workflow input = mill.GetWorkflow( supply);

            foreach (var o in input.Outputs)
            {
                // An output with the same name as an earlier entry overwrites it in the scheme.
                scheme[o.name] = o;
            }
            
            foreach (var m in input.mills)
            {
                m.CreateScheme(scheme, supply);
            }


            var all = AllInput(mill, supply);

            // Each direct output depends on all collected inputs; the indexer
            // throws when a name is not in the scheme.
            foreach (var r in input.Outputs)
            {
                (scheme[r.name] as Requirement).dependsFrom = all.Select(x=> new Dependency(x.name)).ToArray();
            }
        }

        /// <summary>
        /// Collects depth-first: the mill's own inputs first, then each nested mill's, with
        /// duplicates kept. E.g. inputs a,b with a nested mill taking c yields a,b,c.
        /// </summary>
        public static IEnumerable<ParameterConcept> AllInput(this IMill mill, Supplys supply)
        {
            var input = mill.GetWorkflow(supply);
            var reply = new List<ParameterConcept>(input.Inputs);
            foreach (var m in input.mills)
            {
                reply.AddRange(m.AllInput(supply));
            }
            return reply;
        }
    }
}
