/*
 * Keeps the risk-factor references of a holding, at most one per target factor, keyed by target.
 * GetSource returns the reference for a target and creates and stores an empty one on first
 * request, so callers can edit it in place. RemoveTarget drops a target and resets other
 * references that drew from the removed target's affiliate. Enumeration yields the stored
 * references in dictionary order.
 */
using norlebex.Risikofaktor;
// using Evdavik.Algebra.Extensions;
using Evdavik.Conversion;
using Evdavik.Destiny;
using Evdavik.Documents;
// using Evdavik.Drops;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace norlebex.Holding
{
    public class RFReferences : IEnumerable<RFReference>
    {
        private readonly Dictionary<RFRef, RFReference> TargetToSource;

        public RFReferences()
        {
            TargetToSource = new Dictionary<RFRef, RFReference>();
        }

        public void Clear()
        {
            TargetToSource.Clear();
        }

        public void Add(RFReference r)
        {
            // Dictionary.Add throws if a reference for the same target is already present; key
            // equality is whatever RFRef defines.
            TargetToSource.Add(r.target, r);
        }

        public List<RFRef> GetTargets()
        {
            return TargetToSource.Keys.ToList();
        }


        /// <summary>
        /// Does nothing for an unknown target.
        /// </summary>
        public void RemoveTarget(RFRef target)
        {
            if (TargetToSource.ContainsKey(target))
            {
                TargetToSource.Remove(target);
                foreach (var v in TargetToSource.Values)
                {
                    // Compares the affiliate only, not the factor id, so every reference sourced
                    // from that affiliate is reset to its own target.
                    if (v.sourceaffiliate == target.affiliate)
                    {
                        v.sourceaffiliate = v.targetaffiliate;
                        v.sourcerfid = v.targetrfid;
                    }
                }
            }
        }

        public RFReference GetSource(RFRef target)
        {
            RFReference src = null;
            if (!TargetToSource.TryGetValue(target, out src))
            {
                // A new reference starts with only its target set and is stored immediately, so a
                // second call returns the same object.
                src = new RFReference { target = target };
                Add(src);
            }
            return src;
        }

        #region IEnumerable<RFReference> Member

        IEnumerator<RFReference> IEnumerable<RFReference>.GetEnumerator()
        {
            return ((System.Collections.Generic.IEnumerable<RFReference>)TargetToSource.Values).GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return TargetToSource.Values.GetEnumerator();
        }

        #endregion
    }

}
