/*
 * Interns elements: the element indexer gives indexes 0, 1, 2… in first-seen order, keeping m_ids
 * (element to index) and m_items (index to element) in step under one lock on m_ids. Every other
 * member takes the same lock. Enumeration and KeyValuePairs work on copies taken inside it, so
 * callers iterate without holding the lock.
 */
using System.Collections;
using System.Collections.Generic;

namespace Evdavik.Collections
{
	/// <summary>
	/// Interning table: every distinct element gets the next index; indexes never change.
	/// </summary>
	public class IDDictionary<T> : IEnumerable<T>
	{
		public delegate void AddedEventHander(AddedIDHandlerArguments<T> args);

		private readonly Dictionary<T, int> m_ids;
		private readonly List<T> m_items = new List<T>();

		public IDDictionary() : this(EqualityComparer<T>.Default) { }
		public IDDictionary(IEqualityComparer<T> comparer)
		{
			m_ids = new Dictionary<T, int>(comparer);
		}

		public T this[int index]
		{
			get { lock (m_ids) return m_items[index]; }
		}

		/// <summary>
		/// Index of the element; an unknown element is added.
		/// </summary>
		public int this[T element]
		{
			get
			{
				int id;
				lock (m_ids)
				{
					if (m_ids.TryGetValue(element, out id))
						return id;
					// The new index is the count before the add, so after a and b, element c gets
					// 2 and m_items[2] is c.
					id = m_items.Count;
					m_items.Add(element);
					m_ids.Add(element, id);
				}
				// Runs after the lock is released, so an override may call back into this table;
				// it runs only for a newly added element.
				OnAdded(id, element);
				return id;
			}
		}

		/// <summary>
		/// Index of the element or -1, without adding.
		/// </summary>
		public int TryGet(T element)
		{
			lock (m_ids)
				return element != null && m_ids.TryGetValue(element, out int id) ? id : -1;
		}

		public bool Contains(T element) => TryGet(element) >= 0;

		public int Count
		{
			get { lock (m_ids) return m_items.Count; }
		}

		public IEnumerable<KeyValuePair<T, int>> KeyValuePairs
		{
			get { lock (m_ids) return new List<KeyValuePair<T, int>>(m_ids); }
		}

		protected virtual void OnAdded(int id, T element) { }

		public IEnumerator<T> GetEnumerator()
		{
			List<T> copy;
			lock (m_ids) copy = new List<T>(m_items);
			return copy.GetEnumerator();
		}
		IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
	}

	public class AddedIDHandlerArguments<T>
	{
		public readonly int Index;
		public readonly T Item;
		public AddedIDHandlerArguments(int index, T item)
		{
			Index = index;
			Item = item;
		}
	}
}
