using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Algebra.Attributes
{
    /// <summary>
    /// Process-wide register of attribute names per owner kind (e.g. Prop); each name has one index and one value type.
    /// </summary>
    public static class AttributeRegister<TOwner>
    {
        static readonly object Sync = new object();
        static readonly Dictionary<string, AttrID<TOwner>> m_ids = new Dictionary<string, AttrID<TOwner>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Registers (or finds) the attribute <paramref name="name"/> of type T.</summary>
        public static AttrID<TOwner> IDOf<T>(string name)
        {
            lock (Sync)
            {
                // A name keeps the type of its first registration.
                if (m_ids.TryGetValue(name, out var id))
                    return id;
                return m_ids[name] = new AttrID<TOwner>(m_ids.Count, name, typeof(T));
            }
        }

        /// <summary>The registered attribute of this name, or an invalid ID when unknown.</summary>
        public static AttrID<TOwner> KnownIDOf(string name)
        {
            lock (Sync)
                return name != null && m_ids.TryGetValue(name, out var id) ? id : default(AttrID<TOwner>);
        }
    }

    public struct AttrID<TOwner> : IEquatable<AttrID<TOwner>>
    {
        public readonly int Index;
        public readonly string Name;
        public readonly Type Type;

        internal AttrID(int index, string name, Type type)
        {
            Index = index; Name = name; Type = type;
        }

        public bool IsValid => Name != null;
        public TypeCode tc => Type.GetTypeCode(Type);

        public bool Equals(AttrID<TOwner> other) => Index == other.Index && Name == other.Name;
        public override bool Equals(object obj) => obj is AttrID<TOwner> o && Equals(o);
        public override int GetHashCode() => Index;
        public static bool operator ==(AttrID<TOwner> a, AttrID<TOwner> b) => a.Equals(b);
        public static bool operator !=(AttrID<TOwner> a, AttrID<TOwner> b) => !a.Equals(b);
        public override string ToString() => Name;
    }

    /// <summary>Typed attribute ID with a default value for absent attributes.</summary>
    public struct AttrID<TOwner, T>
    {
        public readonly AttrID<TOwner> id;
        public readonly T Default;

        public AttrID(string name) : this(name, default(T)) { }
        public AttrID(string name, T defaultValue)
        {
            id = AttributeRegister<TOwner>.IDOf<T>(name);
            Default = defaultValue;
        }

        public string Name => id.Name;
        public static implicit operator AttrID<TOwner>(AttrID<TOwner, T> a) => a.id;
        public override string ToString() => id.Name;
    }

    /// <summary>
    /// Attribute values of one item, keyed by attribute ID.
    /// </summary>
    public class AttributeExtendedCollection<TOwner, TKey>
    {
        readonly Dictionary<AttrID<TOwner>, object> m_values = new Dictionary<AttrID<TOwner>, object>();

        /// <summary>The stored value, or null when absent.</summary>
        public object GetAttribute<T>(AttrID<TOwner> id)
        {
            return m_values.TryGetValue(id, out var v) ? v : null;
        }

        public bool HasAttribute(AttrID<TOwner> id) => m_values.ContainsKey(id);

        public void SetAttribute<T>(AttrID<TOwner> id, T value)
        {
            m_values[id] = value;
        }

        public IEnumerable<string> Dump()
        {
            return m_values.Select(x => x.Key.Name + "=" + x.Value).ToList();
        }

        public AttributeExtendedCollection<TOwner, TKey> Clone()
        {
            var ret = new AttributeExtendedCollection<TOwner, TKey>();
            ret.CopyFrom(this);
            return ret;
        }

        public void CopyFrom(AttributeExtendedCollection<TOwner, TKey> source)
        {
            foreach (var kv in source.m_values)
                m_values[kv.Key] = kv.Value;
        }
    }
}
