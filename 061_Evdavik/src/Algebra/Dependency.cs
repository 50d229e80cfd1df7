using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Algebra
{
    /// <summary>
    /// Known dependency. Each item is uniquely linked to a group
    /// </summary>
    
    [DebuggerDisplay("{Item}; Group={Group}")]
    
    public class Dependency
    {
        public readonly string Item;
        public readonly string Group;

        public static readonly Dependency[] Empty = new Dependency[0];

        public Dependency(string item)
        {
            Item = item;
            Group = null;
        }

        public Dependency(string item, string Group)
        {
            Item = item;
            this.Group = Group;
        }


        /// <summary>
        /// Item and Group are compared ignoring case, so "A;x" equals "a;X". A null Group equals
        /// only another null Group.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == this)
                return true;
            if (!(obj is Dependency))
                return false;

            return string.Equals(Item, (obj as Dependency).Item, StringComparison.OrdinalIgnoreCase) &&
              string.Equals(Group, (obj as Dependency).Group, StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            // Both parts are uppercased with the invariant culture before hashing so that values that are equal ignoring case
            // hash alike. Null and empty hash the same, although Equals tells them apart.
            return ((Item ?? string.Empty).ToUpperInvariant() + (Group ?? string.Empty).ToUpperInvariant()).GetHashCode();
        }
    }

    public class DependencyList
    {
        protected Dictionary<string, Dependency> m_list;

        public DependencyList()
        {
            m_list=new Dictionary<string, Dependency>();
        }

        public void Add(string item)
        {
            // The key is the item alone, and its case matters, so "A" and "a" are stored as two
            // entries even though the Dependency objects are equal.
            if (!m_list.ContainsKey(item))
                m_list.Add(item, new Dependency(item));
        }


        public void Add(string item, string group)
        {
            if (string.IsNullOrEmpty(group))
            {
                Add(item);
                return;
            }

            // The item and the group are joined with ';', so an item with no group never clashes
            // with the same item in a group.
            var key = item + ";" + group;
            if (!m_list.ContainsKey(key))
                m_list.Add(key, new Dependency(item,group));
        }

        public IEnumerable<Dependency> Items {
            get { return m_list.Values; }
        }

    }

}
