/*
 * Splits the variables of a template analysis into lock groups tied to executive ranks. Optimize
 * finds the rank from which written variables appear, groups those and their dependents there,
 * then walks the earlier executives of the first authority, giving each a group of newly written
 * variables and their dependents. TempLock keeps each name in one group only. Used names that end
 * up in no group form an "Initial" lock; each group's usable names become a lock "E" plus its
 * index, registered on every authority, and every authority finally unlocks "All" at rank 0.
 */
#pragma warning disable CA1308 // mit ToUpperInvariant() vereinheitlichen
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Evdavik.Algebra.Attributes;
using Evdavik.Compiler;
using Evdavik.Properties;

namespace Evdavik.Algebra.Optimization
{
    public class OptimizeLocks3
    {
        public static AttrID<Prop> LockAttribute = AttributeRegister<Prop>.IDOf<string>("Lock");
        private class LockGroup
        {
            public readonly int rank;
            public readonly string name;
            public readonly IEnumerable<string> modified;
            /// <param name="name">name of the lock</param>
            /// <param name="rank">rank of the executive, that causes the lock</param>
            /// <param name="modified">modified variable caused by executive</param>
            public LockGroup(string name, int rank, IEnumerable<string> modified)
            {
                this.name = name;
                this.rank = rank;
                this.modified = modified;
            }
            /// <summary>
            /// compare set content with modified content of lock
            /// </summary>
            /// <returns>true, if same</returns>
            public bool SameModified(HashSet<string> other)
            {
                return other.SetEquals(this.modified);
            }
        }
        /// <summary>
        /// Working state: modified is the candidate set for the next group, and all holds every
        /// name already placed in a group.
        /// </summary>
        class TempLock
        {
            public readonly List<LockGroup> locks = new List<LockGroup>();
            public HashSet<string> modified;
            public readonly HashSet<string> all = new HashSet<string>();
            public void CreateLock(int Rank)
            {
                // Names that are already grouped are removed, so each name belongs to exactly one
                // group.
                modified.ExceptWith(all);
                all.UnionWith(modified);
                // The set object itself is stored in the group, so callers must assign a new set
                // to modified before changing it again; inserting at the front reverses creation
                // order.
                if (modified.Count > 0)
                    locks.Insert(0, new LockGroup(null, Rank, modified));
            }
            public void AddAllDependingFromModified(TemplateAnalysis2 ta)
            {
                // A snapshot is iterated because the set grows inside the loop; names added here
                // are not expanded again in this call.
                foreach (string f in modified.ToArray())
                {
                    modified.UnionWith(ta.AllDependingFrom(f));
                }
            }
        }

        private TemplateAnalysis2 ta;
        public OptimizeLocks3(TemplateAnalysis2 ta)
        {
            this.ta = ta;
        }
        [SuppressMessage("Globalization", "CA1308:Normalize strings to uppercase", Justification = "<Pending>")]
        public void Optimize(Authorities auth, GroupLockParam glp)
        {
            // finding locks ineffective at Start or if exceeding maximum rank Limit
            TempLock tl = new TempLock();
            EffectedPositions ep = new EffectedPositions();
            int Limit = -1;
            // ep is cleared for each authority, so afterwards it holds only the last authority's
            // claims; Limit keeps the rank found for the last authority that writes and stays -1
            // if none does.
            foreach (IAuthority ca in auth.authorities)
            {
                ep.Clear();
                // Executives are claimed from last to first until one leaves a write claim; if
                // only the second-to-last writes, the last is claimed first, then that one, and
                // Limit becomes its rank.
                foreach (IExecutive e in ca.Executives().Reverse())
                {
                    ep.Claim(e);
                    if (ep.ByOperation(op.write).Any())
                    {
                        Limit = e.Rank;
                        break;
                    }
                }
            }
            tl.modified = new HashSet<string>(ep.ByOperation(op.write));
            // Dependencies are recorded for the directly written names before the set is widened
            // with their dependents.
            foreach (string ii in tl.modified)
                glp.CreateDependency(ii, ta.AllDependingFrom(ii));
            tl.AddAllDependingFromModified(ta);
            tl.CreateLock(Limit);

            ep.Clear();
            // Only the first authority's executives are split further, so at least one authority
            // is required; First throws on an empty sequence.
            IExecutive[] six = auth.authorities.First().Executives().ToArray();
            for (int i = six.Length - 1; i >= 0; i--)
            {
                // Only executives ranked below Limit get their own groups; CreateLock drops names
                // already taken by a later executive.
                if (six[i].Rank < Limit)
                {
                    ep.Clear();
                    six[i].Claim(ep);
                    tl.modified = new HashSet<string>(ep.ByOperation(op.write));
                    tl.AddAllDependingFromModified(ta);
                    tl.CreateLock(six[i].Rank);
                }
            }
            // Used names that are in no group are locked as "Initial" at rank 100 on every
            // authority.
            string[] initialLock = ta.Used.Select(x => x.name).Except(tl.all).ToArray();
            glp.CreateLock("Initial", initialLock);
            foreach (IAuthority a in auth.authorities)
                a.AddLock("Initial", 100);
            // Because groups were inserted at the front, index 0 is the earliest executive and the
            // Limit group comes last.
            for (int i = 0; i < tl.locks.Count; i++)
            {
                // Keeps only names that exist in ta.All, are lockable and are used.
                List<String> lockname = new List<string>();
                foreach (string l in tl.locks[i].modified)
                    if (ta.All.ContainsKey(l) && ta.All[l].Lockable() && ta.All[l].Used != 0)
                        lockname.Add(l);
                if (lockname.Count > 0)
                {
                    // Names come from the group index, so groups left empty leave gaps: nonempty
                    // groups at 0 and 2 become E0 and E2.
                    string name = string.IsNullOrEmpty(tl.locks[i].name) ? string.Format("E{0}", i) : tl.locks[i].name;
                    glp.CreateLock(name, lockname);
                    // Only unnamed groups are registered on the authorities, and CreateLock
                    // creates every group without a name.
                    if (string.IsNullOrEmpty(tl.locks[i].name))
                        foreach (IAuthority a in auth.authorities)
                            a.AddLock(name, tl.locks[i].rank);
                }
            }
            foreach (IAuthority a in auth.authorities)
                a.AddUnlock("All", 0);
        }
    }
}
