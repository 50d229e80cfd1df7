/*
 * Implements IDictionary over a list of pairs in insertion order, so each lookup is a linear scan
 * through IndexOf using the given comparer or the default one. A missing key reads as
 * DefaultNotFoundElement instead of throwing. The indexer setter replaces a pair in place, while
 * Add throws on a duplicate key. ShortBidirectionalDictionary scans the same list from value to
 * key.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Collections
{
	/// <summary>
	/// Dictionary for a few entries kept in a list and searched linearly; the indexer returns
	/// DefaultNotFoundElement for a missing key.
	/// </summary>
	public class ShortDictionary<TKey, TValue> : IDictionary<TKey, TValue>, IReadonlyIndex<TKey, TValue>
	{
		protected readonly List<KeyValuePair<TKey, TValue>> m_items = new List<KeyValuePair<TKey, TValue>>();
		protected readonly IEqualityComparer<TKey> m_comparer;

		public ShortDictionary(TValue defaultNotFoundElement, IEqualityComparer<TKey> comparer = null)
		{
			DefaultNotFoundElement = defaultNotFoundElement;
			m_comparer = comparer ?? EqualityComparer<TKey>.Default;
		}

		public TValue DefaultNotFoundElement { get; set; }

		protected int IndexOf(TKey key)
		{
			for (int i = 0; i < m_items.Count; i++)
				if (m_comparer.Equals(m_items[i].Key, key))
					return i;
			return -1;
		}

		public virtual TValue this[TKey key]
		{
			get
			{
				int i = IndexOf(key);
				return i < 0 ? DefaultNotFoundElement : m_items[i].Value;
			}
			set
			{
				// A new key is appended at the end; an existing one is replaced at the same index,
				// so enumeration keeps the order in which keys were first added.
				int i = IndexOf(key);
				if (i < 0)
					m_items.Add(new KeyValuePair<TKey, TValue>(key, value));
				else
					m_items[i] = new KeyValuePair<TKey, TValue>(key, value);
			}
		}

		/// <summary>
		/// Keys and Values build new lists on each call, so changes to them do not reach this
		/// dictionary.
		/// </summary>
		public ICollection<TKey> Keys => m_items.Select(x => x.Key).ToList();
		public ICollection<TValue> Values => m_items.Select(x => x.Value).ToList();
		public int Count => m_items.Count;
		public bool IsReadOnly => false;

		public virtual void Add(TKey key, TValue value)
		{
			if (IndexOf(key) >= 0)
				throw new ArgumentException("An item with the same key has already been added.");
			m_items.Add(new KeyValuePair<TKey, TValue>(key, value));
		}
		public void Add(KeyValuePair<TKey, TValue> item) => Add(item.Key, item.Value);
		public virtual void Clear() => m_items.Clear();
		public bool Contains(KeyValuePair<TKey, TValue> item)
		{
			int i = IndexOf(item.Key);
			// Values are compared with the default comparer of TValue; m_comparer applies only to
			// keys.
			return i >= 0 && EqualityComparer<TValue>.Default.Equals(m_items[i].Value, item.Value);
		}
		public bool ContainsKey(TKey key) => IndexOf(key) >= 0;
		public void CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex) => m_items.CopyTo(array, arrayIndex);
		public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator() => m_items.GetEnumerator();
		public virtual bool Remove(TKey key)
		{
			int i = IndexOf(key);
			if (i < 0)
				return false;
			m_items.RemoveAt(i);
			return true;
		}
		public bool Remove(KeyValuePair<TKey, TValue> item) => Contains(item) && Remove(item.Key);
		public bool TryGetValue(TKey key, out TValue value)
		{
			int i = IndexOf(key);
			// On a miss the out value is DefaultNotFoundElement, not default(TValue), so callers
			// must check the return value.
			value = i < 0 ? DefaultNotFoundElement : m_items[i].Value;
			return i >= 0;
		}
		IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
	}
}

namespace Evdavik.Collections
{
	/// <summary>
	/// ShortDictionary that also finds the key of a value.
	/// </summary>
	public class ShortBidirectionalDictionary<TKey, TValue> : ShortDictionary<TKey, TValue>
	{
		private readonly IEqualityComparer<TValue> m_valueComparer;

		public ShortBidirectionalDictionary(TValue defaultNotFoundElement, IEqualityComparer<TKey> keyComparer, IEqualityComparer<TValue> valueComparer)
			: base(defaultNotFoundElement, keyComparer)
		{
			m_valueComparer = valueComparer ?? EqualityComparer<TValue>.Default;
		}

		public bool TryGetKey(TValue value, out TKey key)
		{
			// Returns the key of the first pair in insertion order whose value matches, so with
			// duplicate values the earliest-added key wins.
			foreach (var item in m_items)
				if (m_valueComparer.Equals(item.Value, value))
				{
					key = item.Key;
					return true;
				}
			key = default(TKey);
			return false;
		}
	}
}
