/*
 * Collects a mill's inputs, outputs and nested mills, registering each requirement in its own
 * scheme by case-insensitive name. Adding a name already in the scheme reuses the stored
 * requirement rather than the one passed in, so one name maps to one shared instance across inputs
 * and outputs. Input requirements that are also mills are added as nested mills.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Investigator
{
    public class Workflow
    {
        readonly Dictionary<string, Requirement> inputs;
        readonly Dictionary<string, Requirement> outputs;
        internal readonly List<IMill> mills;
        public readonly ParameterScheme scheme;

        public Workflow()
        {
            inputs = new Dictionary<string, Requirement>(StringComparer.InvariantCultureIgnoreCase);
            outputs = new Dictionary<string, Requirement>(StringComparer.InvariantCultureIgnoreCase);
            mills = new List<IMill>();
            scheme = new ParameterScheme();
        }

        public IEnumerable<Requirement> Outputs { get { return outputs.Values; } }
        public IEnumerable<Requirement> Inputs { get { return inputs.Values; } }
        
        /// <summary>A value by name (084's mills): the scheme's requirement, created (double) when the scheme has none yet.</summary>
        public void AddInput(string parameter)
        {
            AddInput(new Requirement(parameter));
        }
        public void AddOutput(string parameter)
        {
            AddOutput(new Requirement(parameter));
        }

        public void AddInput(Requirement r)
        {
            ParameterConcept c;
            if (scheme.TryGetValue(r.name, out c))
            {
                // The stored concept must be a Requirement or the cast throws; Dictionary.Add
                // throws on a repeated input name.
                inputs.Add(r.name, (Requirement)c);
            }
            else
            {
                scheme[r.name] = r;
                inputs.Add(r.name, r);
            }
            // Checks the passed object, not the stored one, for IMill.
            if (r is IMill)
                AddMill(r as IMill);
        }
        public void AddMill(IMill m)
        {
            // Duplicate mills, as judged by Equals, are ignored.
            if (!mills.Contains(m))
            {
                mills.Add(m);
            }
        }

        public void AddOutput(Requirement r)
        {
            ParameterConcept c;
            if (scheme.TryGetValue(r.name, out c))
            {
                outputs.Add(r.name, (Requirement)c);
            }
            else
            {
                scheme[r.name] = r;
                outputs.Add(r.name, r);
            }
        }
        public void Clear()
        {
            // The scheme is not cleared, so re-adding a name afterwards reuses the earlier
            // requirement.
            inputs.Clear(); 
            outputs.Clear();
            mills.Clear();
        }

        public void ClearInputOutput()
        {
            // Registered mills are kept.
            inputs.Clear();
            outputs.Clear();
        }
    }
}
