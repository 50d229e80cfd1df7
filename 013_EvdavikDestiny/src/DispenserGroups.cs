/*
 * Keeps display metadata for dispensers, keyed by dispenser index: an internal name, a label, a
 * group and an auxiliary flag. A null group is stored as an empty string, and items with an empty
 * group are reported as ungrouped. An index is stored only once: adding it again with the same
 * group keeps the first entry, while a different group throws.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Evdavik.Algebra.Collections;
using Evdavik.Collections;
using Evdavik.Basics;

namespace Evdavik.Destiny
{
    [DebuggerDisplay("DispenserItem {index.Index} {name} {label} {group}")]
    public class DispenserItem
    {
        public readonly Int<Dispenser> index;
        public readonly string label;
        public readonly string group;
        public readonly string name;
        public readonly bool auxiliary;

        public DispenserItem(Int<Dispenser> index, string name, string label, string group, bool auxiliary)
        {
            this.name = name;
            this.index = index;
            this.label = label;
            this.group = group;
            this.auxiliary = auxiliary;
        }
    }

    public class DispenserGroups
    {
        private readonly NullableDictionary<Int<Dispenser>,DispenserItem> items;

        public DispenserGroups()
        {
            items = new NullableDictionary<Int<Dispenser>, DispenserItem>();
        }


        public IEnumerable<string> GroupNames => items.Values.Where(x=>!string.IsNullOrEmpty(x.group)).Select(x=>x.group).Distinct();
        public IEnumerable<DispenserItem> UngroupedItems => items.Values.Where(x=>string.IsNullOrEmpty(x. group));

        /// <summary>
        /// Uses the internal name as the label as well and marks the item as not auxiliary.
        /// </summary>
        public void AddDispenserLabel(Int<Dispenser> name, string internalname, string group)
        {
            AddDispenserLabel(name, internalname,internalname,group,false);
        }

        public void AddDispenserLabel(Int<Dispenser> name, string internalname, string label, string group, bool auxiliary)
        {
            // Invalid indices, such as the result of Find for an unknown name, are rejected.
            if (!name.IsValid) throw new InvalidOperationException();
            if (items.TryGetValue(name, out var exist))
            {
                // Repeating an index with the same group, where null counts as empty, keeps the
                // original name and label without error.
                if (exist.group != (group ?? string.Empty))
                    throw new InvalidProgramException($"adding item {name} to group {group} but already assigned to group {exist.group}");
            }
            else
            {
                items.Add(name,
                    new DispenserItem(name, internalname, label, @group ?? string.Empty, auxiliary));
            }
        }

        public IEnumerable<DispenserItem> GetItemsPerGroup(string group)
        {
            // Exact, case-sensitive match. Pass an empty string to get ungrouped items, since null
            // groups were stored as empty; null matches nothing.
            return items.Values.Where(x => x.group==group);
        }

        public DispenserItem GetItem(string name)
        {
            // Matches the internal name case-sensitively and returns null when nothing matches,
            // unlike the composer's case-insensitive lookup.
            return items.Values.FirstOrDefault(x => x.name == name);
        }
    }
}
