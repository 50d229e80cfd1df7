/*
 * A TypeReader that snapshots the non-dynamic assemblies loaded at construction into a lookup by
 * simple name, ignoring case. Assembly-qualified lookups then avoid rescanning the domain.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Linq;

namespace Evdavik.AppComposition.Markup
{
    public class CachingTypeReader : TypeReader
    {
        private readonly Dictionary<string, Assembly> m_assemblies;

        public CachingTypeReader()
        {
            // ToDictionary throws ArgumentException when two loaded assemblies share a simple
            // name, ignoring case. Assemblies loaded after construction are absent from the
            // snapshot.
            m_assemblies = (from x in AppDomain.CurrentDomain.GetAssemblies()
                            where !x.IsDynamic
                            select x).ToDictionary(x => x.GetName().Name, StringComparer.OrdinalIgnoreCase);
        }


        protected override Type LooseFindType(string classname)
        {
            m_assemblies.Values.Select(ass => ass.GetType(classname, false, true)).FirstOrDefault(t => t != null);
            return TypeReader.FindType(classname);
        }

        /// <summary>
        /// An unknown assembly name returns null, which lets FullFindType fall back to the loose
        /// search.
        /// </summary>
        protected override Type FindType(string assemblyname, string classname)
        {
            Assembly a;
            if (m_assemblies.TryGetValue(assemblyname, out a))
                return a.GetType(classname, false, true);
            return null;
        }
    }
}
