/*
 * Represents one loaded module: a name, a dependency list, and buckets of AppEnum entries keyed by
 * enum class name, ignoring case. ModuleLoader fills the buckets, LoadDependencies links a
 * top-level module to the modules loaded with it, and the query methods walk that link
 * recursively.
 */
using System;
using System.Collections.Generic;
using Evdavik.AppComposition.Markup;
using Evdavik.Services;

namespace Evdavik.AppComposition.Modules
{
	public class XDLL : IComparable<XDLL>
    {
        private readonly string m_name;
        protected readonly List<XDLL> dependencies;
        private readonly Dictionary<string, List<AppEnum>> m_enums;

        public XDLL(string name)
        {
            m_name = name;
            m_enums = new Dictionary<string, List<AppEnum>>(StringComparer.OrdinalIgnoreCase);
            dependencies = new List<XDLL>();
        }
        /// <summary>
        /// Keys created empty by the indexer are included as well.
        /// </summary>
        public void GetEnumKeys(HashSet<string> set)
        {
            set.UnionWith(m_enums.Keys);
            foreach (XDLL d in dependencies)
                d.GetEnumKeys(set);
        }
        /// <summary>
        /// Makes the first item own all the others as its dependencies and shrinks the list to that
        /// item; for example, [A, B, C] becomes [A] with dependencies B and C. Lists of zero or one
        /// item are left unchanged.
        /// </summary>
        public static void LoadDependencies(List<XDLL> list)
        {
            if (list.Count > 1)
            {
                XDLL main = list[0];
                main.dependencies.Clear();
                for (int i = 1; i < list.Count; i++)
                    main.dependencies.Add(list[i]);
                list.RemoveRange(1, list.Count - 1);
            }
        }
        public List<AppEnum> this[string EnumClass]
        {
            get
            {
                List<AppEnum> list;
                // A missing bucket is created and stored, so callers can add to the returned list
                // directly.
                if (!m_enums.TryGetValue(EnumClass, out list))
                {
                    list = new List<AppEnum>();
                    m_enums[EnumClass] = list;
                }
                return list;
            }
        }

        public string name
        {
            get { return m_name; }
        }
        public override string ToString()
        {
            return m_name;
        }

        /// <summary>
        /// Appends this module's entries, then each dependency's, to the list. A name already
        /// present, ignoring case, is reported once per match but is still added.
        /// </summary>
        public void GetEnum(string EnumClass, List<AppEnum> list)
        {
            var l = this[EnumClass];
            foreach (var nu in l)
            {
                foreach (var x in list)
                {
                    if (string.Equals(x.Name, nu.Name, StringComparison.OrdinalIgnoreCase))
                    {
                        Central.Instance.Console().Prompt("Doppelter Eintrag Klasse " + EnumClass + ", Name=" + x.Name + ", Wert=" + x.Description, ConsoleCategory.Write);
                    }
                }
                list.Add(nu);
            }
            foreach (var dll in dependencies)
                dll.GetEnum(EnumClass, list);
        }

        public int CompareTo(XDLL other)
        {
            return StringComparer.OrdinalIgnoreCase.Compare(this.name, other.name);
        }
    }
}
