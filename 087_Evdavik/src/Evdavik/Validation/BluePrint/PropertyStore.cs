using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Validation.BluePrint
{
	/// <summary>
	/// property store implementation
	/// </summary>
	public class PropertyStore: System.Collections.IEnumerable,System.Collections.Generic.IEnumerable<KeyValuePair<IDType<Prop>,object>>,IPropertySource
	{
		/// <summary>
		/// A shared empty list, so enumerating a store that has never been written allocates
		/// nothing.
		/// </summary>
		private static readonly List<KeyValuePair<IDType<Prop>, object>> m_empty = new List<KeyValuePair<IDType<Prop>, object>>(0);

		private SortedList<IDType<Prop>, object> m_list;

		/// <summary>
		/// The sorted list is created on the first write only; readers check m_list for null and
		/// never create it.
		/// </summary>
		private SortedList<IDType<Prop>, object> List => m_list ?? (m_list = new SortedList<IDType<Prop>, object>(4));


		System.Collections.Generic.IEnumerator<System.Collections.Generic.KeyValuePair<IDType<Prop>, object>> System.Collections.Generic.IEnumerable<System.Collections.Generic.KeyValuePair<IDType<Prop>, object>>.GetEnumerator()
		{
			return m_list?.GetEnumerator() ?? m_empty.GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return ((System.Collections.IEnumerable)m_list)?.GetEnumerator() ?? m_empty.GetEnumerator();
		}
		/// <summary>
		/// get reverence to an property or if unset default()
		/// </summary>
		/// <typeparam name="T">type of property</typeparam>
		/// <param name="key">the name</param>
		/// <returns>the value</returns>
		public  T Get<T>(PropertyID<T> key)
		{
			if (m_list == null) return default(T);
			object r;
			// The stored object is cast to T; a value stored under the same name through a
			// PropertyID of another type makes this throw InvalidCastException.
			if (m_list.TryGetValue(key, out r)) return (T)r;
			return default(T);
		}

		/// <summary>
		/// gets the value or return did't exist or did't contain an usable value
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="key"></param>
		/// <param name="value"></param>
		/// <returns>if(yes the value is set in the instance) true else false</returns>
		public  bool TryGet<T>(PropertyID<T> key,out T value)
		{
			if (m_list == null) { value = default(T); return false; }
			object r;
			if (m_list.TryGetValue(key, out r))
			{
				value = (T)r;
				return true;
			}
			value = default(T);
			return false;
		}
		/// <summary>
		/// get reverence to an property or if unset defaultValue
		/// </summary>
		/// <typeparam name="T">type of property expected</typeparam>
		/// <param name="key">name of property</param>
		/// <param name="defaultValue">value to retieve when not found</param>
		/// <returns>value of property or default value</returns>
		public  T Get<T>(PropertyID<T> key,T defaultValue)
		{
			if (m_list == null) return defaultValue;
			object r;
			if (m_list.TryGetValue(key, out r)) return (T)r;
			return defaultValue;
		}

		/// <summary>
		/// set a property
		/// </summary>
		/// <typeparam name="T">type of propertyy</typeparam>
		/// <param name="key">name of property</param>
		/// <param name="value">value to set</param>
		public  void Set<T>(PropertyID<T> key,T value)
		{
			// A null value removes the entry instead of storing it, so a stored value is never
			// null and TryGet true means a non-null value.
			if (value == null)
			{
				Remove(key);
				return;
			}
			// SortedList.Add throws ArgumentException if the key is already present; the indexer
			// setter overwrites instead.
			List[key] = value;
		}

		/// <summary>
		/// remove an property setting from this
		/// </summary>
		/// <param name="key">name of property to remove</param>
		public void Remove(IDType<Prop> key)
		{
			m_list?.Remove(key);
		}

		/// <summary>
		/// indexier for property access
		/// </summary>
		/// <param name="key">the name of property</param>
		/// <returns>the property value or null when not set</returns>
		public object this[IDType<Prop> key]
		{
			get { object r; if (m_list != null && m_list.TryGetValue(key, out r)) return r; return null; }
			set
			{
				if (value == null)
				{
					Remove(key);
					return;
				}
				List[key] = value;
			}
		}
	}

	/// <summary>
	/// Definition of an property slot 
	/// </summary>
	/// <typeparam name="T">the type of property</typeparam>
	public class PropertyID<T>: Key<Prop,T>
	{
		/// <summary>
		/// creates a instance by an property name
		/// </summary>
		/// <param name="name">the property name</param>
		public PropertyID(string name) : base(name)
		{
		}

		/// <summary>
		/// creates a instance by an local property name
		/// </summary>
		/// <param name="name">the property name</param>
		public PropertyID(IDType<Prop> name):base(name)
		{
		}

		/// <summary>
		/// define an implicit cast operator for automatic instance creation. 
		/// In many cases makes the need for an constructor obsolet.
		/// </summary>
		/// <param name="name">the property name instance</param>
		/// <returns>the created instance</returns>
		[System.Diagnostics.DebuggerStepThrough()]
		public static implicit operator PropertyID<T>(string name)
		{
			return new PropertyID<T>(name);
		}
		/// <summary>
		/// cast operation to get local property from defintion
		/// </summary>
		/// <param name="dm">property definition</param>
		/// <returns>local property</returns>
		public static implicit operator IDType<Prop>(PropertyID<T> dm)
		{
			// Converts to the underlying key so a typed ID can be used where an untyped key is
			// expected, as in Remove and the indexer.
			return dm.ID;
		}

		
	}
}
