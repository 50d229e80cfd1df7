/*
 * Takes a snapshot of the values of a fixed set of double positions from a period's property
 * provider, and writes them back later. The value array is parallel to the accessor array.
 */
using Evdavik.Properties;

namespace Evdavik.Sim
{
    public class Plancache : ICache
    {
        protected readonly IPropertyAccessor<double>[] m_items;
        protected readonly Competence m_competence;
        protected readonly double[] m_values;
        public Plancache(int alt, int period, IPropertyAccessor<double>[] items)
        {
            m_competence = new Competence(period,alt);
            m_items = items;
            m_values = new double[items.Length];
        }

        public void SaveToCache(PropertyProvider simperiod)
        {
            for (int a = 0; a < m_items.Length; a++)
                m_values[a] = simperiod[m_items[a]];
        }

        public void RestoreFromCache(PropertyProvider simperiod)
        {
            // Before any SaveToCache call, the array still holds zeros, so restoring writes 0 to
            // each position.
            for (int a = 0; a < m_items.Length; a++)
                simperiod[m_items[a]] = m_values[a];
        }
    }
}
