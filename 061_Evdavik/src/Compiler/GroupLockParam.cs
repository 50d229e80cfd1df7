/*
 * Collects named group locks, each a set of member names, along with member dependencies.
 * InitializeCode then closes the object against further changes and checks that no member belongs
 * to two locks. If any lock exists, it adds a GroupLockSectionShort built from both collections to
 * the generated class.
 */
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Compiler
{
    public class GroupLockParam
    {
        public struct InternalLock
        {
            public string LockName;
            public string[] LockedMembers;
          
        }

        readonly List<InternalLock> grouplocks;
        readonly Dictionary<string, string[]> dependencies;

        bool bClosed = false;

        public GroupLockParam()
        {
            grouplocks = new List<InternalLock>();
            dependencies = new Dictionary<string, string[]>(System.StringComparer.OrdinalIgnoreCase);
        }

        public void CreateLock(string lockname, IEnumerable<string> member)
        {
            if (bClosed)
                throw new System.InvalidOperationException();

            grouplocks.Add(new InternalLock() { LockName = lockname, LockedMembers = member.ToArray() });
        }

        public bool ContainsLock(string lockname)
        {
            // Lock names match case-insensitively here.
            return grouplocks.Any(x => System.StringComparer.OrdinalIgnoreCase.Equals(x.LockName, lockname));
        }

        public void CreateDependency(string rootmember, IEnumerable<string> dependingmember)
        {
            if (bClosed)
                throw new System.InvalidOperationException();

            // Dependency keys compare case-insensitively, so adding "Foo" after "foo" throws from
            // Dictionary.Add like any duplicate.
            dependencies.Add(rootmember, dependingmember.ToArray());
        }

        public void AddDependency(IDictionary<string, string[]> dict)
        {
            if (bClosed)
                throw new System.InvalidOperationException();

            foreach (var v in dict)
                dependencies.Add(v.Key, v.Value);
        }

        public IEnumerable<string> AllLockMember
        {
            get
            {
                // May list a member twice until InitializeCode has ruled out overlapping locks.
                return grouplocks.SelectMany(x => x.LockedMembers);
            }
        }

        public void InitializeCode(GeneratedClass gc, bool bPermaLock = false)
        {
            // The object is closed before validation, so even a failed check leaves it closed. The
            // overlap check compares member names case-sensitively: with locks A {x, y} and B {y,
            // z}, it throws at B because y is already in the set.
            bClosed = true;
            HashSet<string> hs = new HashSet<string>();
            foreach (var v in grouplocks)
            {
                if (v.LockedMembers.Intersect(hs).Any())
                    throw new System.InvalidOperationException("GroupLocks not counterwise exclusive");
                hs.UnionWith(v.LockedMembers);
            }

            
            if (grouplocks.Count > 0)
            {
                GroupLockSectionShort gls = new GroupLockSectionShort(grouplocks , this.dependencies, bPermaLock);
                gc.AddSection(gls);
            }
        }
    }
}
