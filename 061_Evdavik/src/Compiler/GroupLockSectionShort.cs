/*
 * Generates C# source text for group locks, in which each lock becomes one or more uint bit fields
 * in the generated class. In each field, bit 0 marks the group as locked and bits 1 to 31 mark
 * members whose value is cached. The constructor indexes every locked member to its block and bit,
 * and maps each dependency key to the first lock that uses any of that key's values. The Create,
 * Ensure, SetModified and Unlock methods read these tables to emit fields, lock and unlock
 * methods, ILockable accessor classes, getter caching code and reset statements. With PermaLock
 * set, no lock or unlock methods or accessor classes are emitted, and getters cache on first read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Evdavik.Compiler
{
    public class GroupLockSectionShort : CodeSection, GLS
    {
        /// <summary>
        /// Maps a dependency key to the index of the first lock whose members include any of that
        /// key's values; the string overloads of EnsureLocked, SetModified and Unlock reset that
        /// lock and every later lock.
        /// </summary>
        readonly Dictionary<string, int> ModifiedPositionToFirstLockMapping;

        /// <summary>
        /// When true, getters cache on their first read without needing bit 0, and no lock or
        /// unlock methods or ILockable classes are generated.
        /// </summary>
        readonly bool PermaLock;

        /// <summary>
        /// Locks are kept in input order, and a lock's position in this list equals its lockid, so
        /// Locks[lockid] finds it.
        /// </summary>
        readonly List<Lock> Locks;
        /// <summary>
        /// Keys are case-insensitive; Add throws ArgumentException if a member name appears twice,
        /// even in different locks or differing only in case.
        /// </summary>
        readonly Dictionary<string, LockPosition> Members;

        /// <summary>
        /// Places a member in its lock: 31 members share one uint block, and bit 0 of every block
        /// is left for the lock flag.
        /// </summary>
        class LockPosition
        {
            public readonly int lockid;
            public readonly int block;
            public readonly int bitmask;

            public LockPosition(int lockid, int index)
            {
                this.lockid = lockid;
                // Example: index 0 gives block 0 and bitmask 0x2; index 30 gives block 0 and bit
                // 31 (0x80000000); index 31 gives block 1 and bitmask 0x2 again.
                block = index / 31;
                int bl = (index % 31) + 1;
                bitmask = 1 << bl;
            }
        }

        public GroupLockSectionShort(IEnumerable<GroupLockParam.InternalLock> locks, IDictionary<string, string[]> dependencies, bool permaLock)
        {
            Members = new Dictionary<string, LockPosition>(StringComparer.OrdinalIgnoreCase);
            Locks = new List<Lock>();
            Name = "GroupLock";
            PermaLock = permaLock;

            ModifiedPositionToFirstLockMapping = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

            // Speicher mapping von Member auf zugehörigen Lock im dictionary Members, 
            // und zusätzlich von Property auf Lock in Liste Locks
            // berechne Masek, die zum Freischalten des Members notwendig ist
            foreach (var l in locks)
            {
                int index = Locks.Count;
                Locks.Add(new Lock(index, l.LockName, l.LockedMembers.Length, l.LockedMembers));

                for (int i = 0; i < l.LockedMembers.Length; i++)
                {
                    Members.Add(l.LockedMembers[i], new LockPosition(index, i));
                }
            }

            foreach (var d in dependencies)
            {
                // wird ein Dependency in einem bestimmten Member benutzt
                var mappedLock = Locks.FirstOrDefault(x => d.Value.Intersect(x.member, StringComparer.OrdinalIgnoreCase).Any());
                if (mappedLock != null)
                    ModifiedPositionToFirstLockMapping.Add(d.Key, mappedLock.lockid);
            }

        }

        /// <summary>
        /// One lock group: its name is used in every generated identifier, and its members are
        /// indexed by their position in member.
        /// </summary>
        [System.Diagnostics.DebuggerDisplayAttribute("Lock {name} id={lockid} {blocks} blocks {member.Length} members")]
        class Lock
        {
            public readonly int lockid;
            public readonly string name; // name der Lock-Variabl
            public readonly int blocks;  // eine uint-Variable für 31 Propertys
            public readonly string[] member;

            public Lock(int lockid, string name, int length, string[] member)
            {
                this.lockid = lockid;
                this.name = name;
                // Example: 0 to 30 members give 1 block and 31 members give 2, because the count
                // is length / 31 + 1.
                this.blocks = (length / 31) + 1;
                this.member = member;
            }
            /// <summary>
            /// Yields GroupLock_{name}0 upward; these names must match the fields CreateGroupLock
            /// writes.
            /// </summary>
            public IEnumerable<string> LockVariable()
            {
                for (int i = 0; i < blocks; i++)
                    yield return $"GroupLock_{name}{i}";
            }
        }

        /// <summary>
        /// Acts only for the "Member" section. GroupLock_All is only needed with two or more locks,
        /// since with one lock the All accessor calls that lock's own methods.
        /// </summary>
        public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (parentSection == "Member")
            {
                foreach (Lock l in Locks)
                    CreateGroupLock(cp, l);

                if (!PermaLock)
                    if (Locks.Count > 1) // keine Block-Verschachtelung bei nur einer Gruppe notwendig
                        CreateGroupLockAll(cp, Locks);
            }
        }
        public override void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (!PermaLock)
            {
                foreach (Lock l in Locks)
                    CreateGroupLockAccessor(cp, l.name, cp.CurrentClass.classname);
                // With a single lock, GroupLock_All is never generated, so the All accessor is
                // pointed at that lock's methods instead.
                CreateGroupLockAccessor(cp, "All", cp.CurrentClass.classname, Locks.Count == 1 ? Locks[0].name : null);
            }
        }


        /// <summary>
        /// Fields start at 0, meaning unlocked with nothing cached. GroupLock_ sets bit 0 in every
        /// block and keeps the cached member bits, while GroupUnlock_ zeroes every block and drops
        /// the lock flag and all cached bits.
        /// </summary>
        void CreateGroupLock(IBlockWriter cp, Lock lck)
        {
            for (int b = 0; b < lck.blocks; b++)
                cp.writer.WriteLine($"internal uint GroupLock_{lck.name}{b} = 0;");

            if (!PermaLock)
            {
                cp.BeginBlock(17, $"internal void GroupLock_{lck.name}()");
                for (int b = 0; b < lck.blocks; b++)
                    cp.writer.WriteLine($"GroupLock_{lck.name}{b} |= 1 ;");
                cp.EndBlock(17);
                cp.BeginBlock(18, $"internal void GroupUnlock_{lck.name}()");
                for (int b = 0; b < lck.blocks; b++)
                    cp.writer.WriteLine($"GroupLock_{lck.name}{b} = 0;");
                cp.EndBlock(18);  
            }



        }
        /// <summary>
        /// Same statements as CreateGroupLock, but across every lock, so one call locks or unlocks
        /// all groups.
        /// </summary>
        void CreateGroupLockAll(IBlockWriter cp, IEnumerable<Lock> items)
        {
            const string blockname = "All";
            cp.BeginBlock(19, $"internal void GroupLock_{blockname}()");
            foreach (Lock l in items)
            {
                for (int b = 0; b < l.blocks; b++)
                    cp.writer.WriteLine($"GroupLock_{l.name}{b} |= 1;");
            }
            cp.EndBlock(19);

            cp.BeginBlock(20, $"internal void GroupUnlock_{blockname}()");
            foreach (Lock l in items)
            {
                for (int b = 0; b < l.blocks; b++)
                    cp.writer.WriteLine($"GroupLock_{l.name}{b} = 0;");
            }
            cp.EndBlock(20);
        }

        /// <summary>
        /// Returns the variable names of the lock at index firstlock and of every lock after it, in
        /// order.
        /// </summary>
        public IEnumerable<string> MultiLock(int firstlock)
        {
            return Locks.Skip(firstlock).SelectMany(x => x.LockVariable());
        }

        /// <summary>
        /// Emits zeroing statements that cast an object named provider to the current class, for
        /// code outside that class.
        /// </summary>
        public string UnlockDependencies(string key, CodingParameter cp)
        {
            int firstlock;
            if (!ModifiedPositionToFirstLockMapping.TryGetValue(key, out firstlock))
                return string.Empty;

            var deps = MultiLock(firstlock);

            return string.Join(" ", deps.Select(x => $"(({cp.CurrentClass.classname})provider).{x} =0;"));
        }

        /// <summary>
        /// settovalue is appended as is, so "= 0" clears, "= 1" keeps only the lock flag and "|= 1"
        /// locks without touching cached bits.
        /// </summary>
        public string UnlockDependencies(string key, String settovalue)
        {
            int firstlock;
            if (!ModifiedPositionToFirstLockMapping.TryGetValue(key, out firstlock))
                return string.Empty;

            var deps = MultiLock(firstlock);

            return string.Join(" ", deps.Select(x => $"{x} {settovalue};"));
        }

        /// <summary>
        /// A default instance has lp null, so callers check NonEmpty before reading LockVariable or
        /// BitMask.
        /// </summary>
        struct LockReference
        {
            public LockPosition lp;
            public string LockName;

            public string LockVariable => $"GroupLock_{LockName}{lp.block}";
            public bool NonEmpty => lp != null;
            public string BitMask => HexLiteral(lp.bitmask);
            public string BitMaskOr(int mask) => HexLiteral(lp.bitmask | mask);

            /// <summary>
            /// Formats uppercase hex with a u suffix: 6 gives "0x6u", and 1 &lt;&lt; 31 gives
            /// "0x80000000u" because X prints the two's-complement bits.
            /// </summary>
            string HexLiteral(int mask)
            {
                return $"0x{mask:X}u";
            }
        }


        /// <summary>
        /// Members outside every lock yield the default reference.
        /// </summary>
        private LockReference GetLockFromMember(string membername)
        {
            LockPosition lp;
            if (Members.TryGetValue(membername, out lp))
            {
                return new LockReference() { lp = lp, LockName = Locks[lp.lockid].name };
            }

            return default(LockReference);
        }


        /// <summary>
        /// In the format strings, {{ and }} emit literal braces, {0} is the lock name and {1} the
        /// class name.
        /// </summary>
        protected void CreateGroupLockAccessor(IBlockWriter cp, string name, string classname, string alternateLockName = null)
        {
            cp.BeginBlock(33, "public class GroupLock_" + name + " : ILockable");
            cp.writer.WriteLine("public void Lock(PropertyProvider provider)");
            cp.writer.WriteLine("{{ (({1})provider).GroupLock_{0}(); }}", alternateLockName ?? name, classname);
            cp.writer.WriteLine("public void Unlock(PropertyProvider provider)");
            cp.writer.WriteLine("{{ (({1})provider).GroupUnlock_{0}(); }}", alternateLockName ?? name, classname);
            cp.EndBlock(33);

            cp.writer.WriteLine();
        }


        /// <summary>
        /// Tests the whole block, so it is true when the group is locked or any member in the same
        /// block is cached.
        /// </summary>
        public string CreateLockAsk(string membername)
        {
            var l = GetLockFromMember(membername);
            if (l.NonEmpty)
            {
                return $"({l.LockVariable}!=0)";
            }
            return null;
        }

        /// <summary>
        /// Tests only this member's own bit, meaning its value is cached.
        /// </summary>
        public string CreateLockTest(string membername)
        {
            var l = GetLockFromMember(membername);
            if (l.NonEmpty)
            {
                return $"(({l.LockVariable} & {l.BitMask})!=0)";
            }
            return null;
        }


        /// <summary>
        /// Declares the Locked_ cache field only for members that belong to a lock; the return
        /// value tells the caller whether it was written.
        /// </summary>
        public bool CreateLockVariable(IBlockWriter bw, string membername, string typename)
        {
            bool contains = Members.ContainsKey(membername);

            if (contains)
                bw.writer.WriteLine($"internal {typename} Locked_{membername};");
            return contains;
        }



        public string EnsureLockAll()
        {
            // Sets bit 0 in every block of every lock, one statement per line.
            return string.Join("\n", MultiLock(0).Select(x => $"{x} |= 1;"));
        }
        public string EnsureLocked(string modifiedposition)
        {
            return UnlockDependencies(modifiedposition, "|= 1");
        }
        /// <summary>
        /// "= 1" clears all cached bits but keeps the group locked, so the next read recomputes and
        /// caches again.
        /// </summary>
        public string SetModified(string modifiedposition)
        {
            return UnlockDependencies(modifiedposition, "= 1");
        }

        public string Unlock(string modifiedposition)
        {
            return UnlockDependencies(modifiedposition, "= 0");
        }


        /// <summary>
        /// With exactly one argument, this delegates to the string overload, which looks the name
        /// up as a dependency key. With none or several, names are member names, unknown ones are
        /// skipped, and Distinct writes a block shared by several members once; an empty array
        /// gives "".
        /// </summary>
        public string EnsureLocked(params string[] membername)
        {
            if (membername.Length == 1)
                return EnsureLocked(membername[0]);

            StringBuilder sb = new StringBuilder();
            foreach (var l in membername.Select(GetLockFromMember).Where(x => x.NonEmpty).Select(x => x.LockVariable).Distinct())
                sb.AppendLine($"{l} |= 1;");
            return sb.ToString();
        }
        public string SetModified(params string[] membername)
        {
            if (membername.Length == 1)
                return SetModified(membername[0]);

            StringBuilder sb = new StringBuilder();
            foreach (var l in membername.Select(GetLockFromMember).Where(x => x.NonEmpty).Select(x => x.LockVariable).Distinct())
                sb.AppendLine($"{l} = 1;");
            return sb.ToString();
        }
        public string Unlock(params string[] membername)
        {
            if (membername.Length == 1)
                return Unlock(membername[0]);

            StringBuilder sb = new StringBuilder();
            foreach (var l in membername.Select(GetLockFromMember).Where(x => x.NonEmpty).Select(x => x.LockVariable).Distinct())
                sb.AppendLine($"{l} = 0;");
            return sb.ToString();
        }

        /// <summary>
        /// With no lock, the getter computes every time. With PermaLock, it caches on the first
        /// read. Otherwise it switches on the member bit and the lock flag together.
        /// </summary>
        public void CreateLockGet(IBlockWriter bw, string membername, string calling, string typeName, List<string> codebefore)
        {
            var l = GetLockFromMember(membername);
            var writer = bw.writer;

            if (!l.NonEmpty)
            {
                if (codebefore.Count > 0)
                {
                    bw.BeginBlock(73);
                    foreach (var f in codebefore) writer.WriteLine(f);
                }
                writer.WriteLine($"return ({typeName}){calling};");
                if (codebefore.Count > 0)
                    bw.EndBlock(73);

            }
            else if (PermaLock)
            {
                // Permalock
                // if ((bits&mask)==0)

                bw.BeginBlock(75, $"if (({l.LockVariable} & {l.BitMask})==0)");
                writer.WriteLine($"{l.LockVariable} |= {l.BitMask};");
                foreach (var f in codebefore)
                    writer.WriteLine(f);
                writer.WriteLine($"Locked_{membername} = ({typeName}){calling};");
                bw.EndBlock(75);
                writer.WriteLine($"return Locked_{membername};");

            }
            else
            {
                // Example with bitmask 0x4: a field value of 0 gives case 0 (unlocked, computed);
                // 1 gives case 1 (locked, not cached yet); 0x5 hits default and returns Locked_.
                bw.BeginBlock(76, "switch(" + l.LockVariable + " & " + l.BitMaskOr(1) + ")");
                if (codebefore.Count > 0)
                {
                    bw.BeginBlock(77, "case 0:");
                    foreach (var f in codebefore) writer.WriteLine(f);
                    writer.WriteLine($"return ({typeName}){calling};");
                    bw.EndBlock(77);
                }
                else
                    writer.WriteLine($"case 0: {{return ({typeName}){calling};}}");


                bw.BeginBlock(78, "case 1:");
                writer.WriteLine($"{l.LockVariable} |= {l.BitMask};");
                foreach (var f in codebefore) writer.WriteLine(f);
                // Sets the member bit before computing, so a later read in the same lock returns
                // the cached value.
                writer.WriteLine($"return Locked_{membername} = ({typeName}){calling};");
                bw.EndBlock(78);
                writer.WriteLine($"default: return Locked_{membername};");
                bw.EndBlock(76);
            }
        }
    }

}
