/*
 * Collects positions to prepare, registering each one once by name. For each it keeps a prepared
 * item built by the subclass, and returns a stable typed index.
 */
using System;
using System.Collections.Generic;
using Evdavik.Properties;
using Evdavik.Sim;

namespace Evdavik.Sim
{
    public abstract class PreparationList<T> where T : class
    {
        protected readonly List<IPosition> m_names;
        protected readonly List<T> m_items;

        protected PreparationList()
        {
            m_names = new List<IPosition>();
            m_items = new List<T>();
        }

        protected abstract T RegisterNew(IPosition position);

        public Int<T> Register(IPosition position)
        {
            // Names match case-insensitively: registering "Sales" and then "SALES" returns index 0
            // both times and calls RegisterNew only once, even if the two positions differ in
            // other ways.
            for (int idx = 0; idx < m_names.Count; idx++)
            {
                if (string.Equals(m_names[idx].Name, position.Name, StringComparison.OrdinalIgnoreCase))
                    return new Int<T>(idx);
            }
            int current = m_names.Count;
            m_names.Add(position);
            m_items.Add(RegisterNew(position));
            return new Int<T>(current);
        }

        public IEnumerable<IPosition> Names { get { return m_names; } }
    }
}
