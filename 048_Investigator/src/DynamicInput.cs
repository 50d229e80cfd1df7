/*
 * Expands a set of root mills into every mill they pull in and reports what they need. Each query
 * builds a fresh Workflow seeded with the roots and walks its mills list by index. Mills appended
 * during a GetWorkflow call are visited in the same pass, for example those added by a FactoryMill
 * whose choice is already supplied. The shared supplies dictionary decides which branches open up.
 */
using System.Collections.Generic;
using System.Linq;

namespace Investigator
{
    public class DynamicInput
    {
        public Supplys supplies;
        private List<IMill> roots;
        public DynamicInput()
        {
            supplies = new Supplys();
            roots = new List<IMill>();
        }

        public void AddRoot(IMill mill)
        {
            roots.Add(mill);
        }


        public IEnumerable<Requirement> Requirements()
        {

            Workflow initial = new Workflow();
            initial.mills.AddRange(roots);
            // Count is re-read on each pass, so the list may grow during the loop. Inputs and
            // outputs are cleared first so that each mill's outputs depend only on that mill's own
            // inputs.
            for (int i = 0; i < initial.mills.Count; i++)
            {
                initial.ClearInputOutput();

                initial.mills[i].GetWorkflow(initial, supplies);
                foreach(var o in initial.Outputs)
                {
                    o.dependsFrom = initial.Inputs.Select(x => new Dependency(x.name)).ToArray();

                }
            }


            return initial.scheme.Parameters().Cast<Requirement>();


        }

        public IEnumerable<IMill> Mills()
        {

            Workflow initial = new Workflow();
            initial.mills.AddRange(roots);
            for (int i = 0; i < initial.mills.Count; i++)
            {
                initial.ClearInputOutput();

                initial.mills[i].GetWorkflow(initial, supplies);
            }


            return initial.mills;


        }


        public Workflow CheckInputComplete()
        {
            Workflow inputs = new Workflow();

            List<IMill> mills = new List<IMill>(roots);
            for (int m=0; m<mills.Count;m++)
            {
                var tempw = StaticMill.GetWorkflow(mills[m], supplies);
                foreach (var input in tempw.Inputs)
                {
                    if (input.source == ExpectedSource.Input && !supplies.ContainsKey(input.name))
                    {
                        inputs.AddInput(input);
                    }
                }
                
                if (tempw.mills.Count > 0)
                {
                    foreach (var um in tempw.mills) {
                        // Names act as identity here: a mill whose Name is already queued is
                        // skipped, which keeps the worklist finite when mills report each other.
                        if (!mills.Any(x => x.Name == um.Name))
                            mills.Add(um); }


                }


            }

            return inputs;
        }




    }
}
