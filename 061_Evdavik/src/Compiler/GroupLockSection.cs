/*
 * Emits code for group locks given as a map from lock name to member names. Inside the class's
 * Member section it writes a lock method and an unlock method per group, plus one IsLocked_ int
 * field per distinct member. At namespace level it writes a GroupLock_ class per group that
 * implements ILockable, casts the provider to the current class and calls those methods.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Compiler
{
    public class GroupLockSection : CodeSection
    {
        public const string SectionName = "GroupLock";
        readonly Dictionary<string, string[]> grouplocks;

        public GroupLockSection(IDictionary<string, string[]> locks)
        {
            Name = SectionName;
            // The copy compares lock names case-insensitively, so two keys that differ only in
            // case make this constructor throw.
            this.grouplocks = new Dictionary<string, string[]>(locks, StringComparer.OrdinalIgnoreCase);
        }

        public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (parentSection == "Member")
            {
                cp.BeginRegion(12, SectionName);
                HashSet<string> members = new HashSet<string>();
                foreach(var v in grouplocks)
                {
                    CreateGroupLock(cp, v.Key, v.Value);
                    // Collecting members in a set writes each IsLocked_ field once, even when
                    // several groups share a member.
                    members.UnionWith(v.Value);
                }
                foreach(var v in members)
                {
                    cp.writer.WriteLine("internal int IsLocked_{0};", v);
                }
                cp.EndRegion(12);
            }
        }
        public override void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            foreach(var v in grouplocks.Keys)
            {
                CreateGroupLockAccessor(cp, v, cp.CurrentClass.classname);
            }
        }

        protected void CreateGroupLock(IBlockWriter cp, string membername, string[] items)
        {
            cp.BeginBlock(40, "internal void GroupLock_" + membername + "()");
            for(int i = 0; i < items.Length; i++)
            {
                // Locking sets bit 1, while unlocking below writes 0 to the whole field rather
                // than clearing just that bit.
                cp.writer.WriteLine("IsLocked_{0} |= 1;", items[i]);
            }
            cp.EndBlock(40);
            cp.BeginBlock(41, "internal void GroupUnlock_" + membername + "()");

            for (int i = 0; i < items.Length; i++)
            {
                cp.writer.WriteLine("IsLocked_{0} = 0;", items[i]);
            }

            cp.EndBlock(41);
        }

        protected void CreateGroupLockAccessor(IBlockWriter cp, string membername, string classname)
        {
            cp.BeginBlock(42, "public class GroupLock_" + membername + " : ILockable");

            cp.writer.WriteLine("public void Lock(PropertyProvider provider)");
            // Doubled braces are literal in the format string, so member A of class C yields {
            // ((C)provider).GroupLock_A(); }.
            cp.writer.WriteLine("{{ (({1})provider).GroupLock_{0}(); }}", membername, classname);

            cp.writer.WriteLine("public void Unlock(PropertyProvider provider)");
            cp.writer.WriteLine("{{ (({1})provider).GroupUnlock_{0}(); }}", membername, classname);
            cp.EndBlock(42);
            cp.writer.WriteLine();
        }

    }
}
