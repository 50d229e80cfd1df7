using System.Collections.Generic;

namespace Evdavik.Collections
{
	/// <summary>
	/// Untyped bag of values stored per interned ID; a missing or mistyped entry reads as null.
	/// </summary>
	public class KeyedCollection<TID>
	{
		private readonly Dictionary<int, object> m_items = new Dictionary<int, object>();

		public T Get<T>(IDType<TID> id) where T : class
		{
			lock (m_items)
				return m_items.TryGetValue(id.Index, out object value) ? value as T : null;
		}
		public T Get<T>(string name) where T : class => Get<T>((IDType<TID>)name);
		public T Get<T>(Key<TID, T> key) where T : class => Get<T>(key.ID);

		public void Set<T>(IDType<TID> id, T value) where T : class
		{
			lock (m_items)
			{
				if (value == null)
					m_items.Remove(id.Index);
				else
					m_items[id.Index] = value;
			}
		}
		public void Set<T>(string name, T value) where T : class => Set<T>((IDType<TID>)name, value);
		public void Set<T>(Key<TID, T> key, T value) where T : class => Set<T>(key.ID, value);
	}

	/// <summary>
	/// Values of one element type stored per interned ID; the indexer returns null when absent.
	/// </summary>
	public class KeyedCollection<TID, TElement> where TElement : class
	{
		private readonly KeyedCollection<TID> m_items = new KeyedCollection<TID>();

		public TElement this[IDType<TID> id]
		{
			get { return m_items.Get<TElement>(id); }
			set { m_items.Set<TElement>(id, value); }
		}
		public void Set<T>(string name, T value) where T : class, TElement => m_items.Set<TElement>(name, value);
	}
}
