/*
 * Copies a sequence of storable properties into a fixed array and gives each one its array
 * position as its StorageIndex, so index and position stay equal.
 */
using Evdavik.Conversion;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Properties
{
    public class PropertyStorageTemplate
    {
        private readonly IStorableProperty[] m_list; //ordered Array of properties(PropertyValueTemplate)

        public int Count { get { return m_list.Length; } }

        public PropertyStorageTemplate(IEnumerable<IStorableProperty> templates)
        {
            // The input is enumerated once here, so later changes to the source sequence do not
            // alter the stored order.
            m_list = templates.ToArray();
            for (short t = 0; t < m_list.Length; t++)
                m_list[t].StorageIndex = new StorageIndex(t);
        }

        public IStorableProperty this[int index] { get { return m_list[index]; } }
    }
}
