/*
 * Stores attributes in a collection that is created on first write, so reads made before any write
 * return default values and DumpAttributes returns null.
 */
using System.Collections.Generic;
using Evdavik.Algebra.Attributes;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
    public class GenericAttributes : IAttributed
    {
        protected AttributeExtendedCollection<Prop,string> m_attributes = null;

        public T GetAttribute<T>(AttrID<Prop> id)
        {
            var item = m_attributes?.GetAttribute<T>(id);
            if (item == null) item = default(T);
            return (T)item;
        }
        /// <summary>
        /// With no stored value, the id's own default is returned instead of default(T).
        /// </summary>
        public T GetAttribute<T>(AttrID<Prop,T> id)
        {
            return (T)((m_attributes?.GetAttribute<T>(id.id)) ?? id.Default);
        }

        public IEnumerable<string> DumpAttributes()
        { return m_attributes?.Dump(); }
        public bool HasAttribute(AttrID<Prop> id)
        {
            return m_attributes?.HasAttribute(id) ?? false;
        }
        public void SetAttribute<T>(AttrID<Prop> id, T value)
        {
            if (m_attributes == null) m_attributes = new AttributeExtendedCollection<Prop, string>();
            m_attributes.SetAttribute(id, value);
        }
        public void SetAttribute<T>(AttrID<Prop,T> id, T value)
        {
            SetAttribute(id.id, value);
        }
 
        /// <summary>
        /// Clearing writes the default value rather than removing the entry.
        /// </summary>
        public void ClearAttribute<TValue>(AttrID<Prop> id)
        {
            this.SetAttribute(id, default(TValue));
        }
        public void ClearAttribute<TValue>(AttrID<Prop, TValue> id)
        {
            this.SetAttribute(id, id.Default);
        }
    }
}
