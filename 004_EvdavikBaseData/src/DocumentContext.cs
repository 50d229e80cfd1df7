/*
 * Attribute bag keyed by string. Lookups ignore case, so "Mode" and "mode" address the same entry.
 */
using Evdavik.Algebra.Collections;
using System;
namespace Evdavik.BaseData
{
    public class DocumentContext
    {
        protected NullableDictionary<String, object> m_attributes;

        public DocumentContext()
        {
            m_attributes = new NullableDictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        }

        public object this[string key]
        {
            get
            {
                return m_attributes[key];
            }
            set
            {
                m_attributes[key] = value;
            }
        }
    }
}
