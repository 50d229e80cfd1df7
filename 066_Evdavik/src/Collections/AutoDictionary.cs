using System;
using System.Collections.Generic;

namespace Evdavik.Collections
{
	/// <summary>
	/// Dictionary whose indexer creates a missing value with the given function and stores it.
	/// The indexer locks the dictionary, so threads that share it can read and fill it at once.
	/// </summary>
	public class AutoDictionary<TKey, TValue> : Dictionary<TKey, TValue>
	{
		private readonly Func<TKey, TValue> m_create;

		public AutoDictionary(Func<TKey, TValue> create) : this(create, EqualityComparer<TKey>.Default) { }
		public AutoDictionary(Func<TKey, TValue> create, IEqualityComparer<TKey> comparer) : base(comparer)
		{
			m_create = create ?? throw new ArgumentNullException(nameof(create));
		}

		public new TValue this[TKey key]
		{
			get
			{
				lock (this)
				{
					if (!TryGetValue(key, out TValue value))
					{
						value = m_create(key);
						base[key] = value;
					}
					return value;
				}
			}
			set { lock (this) base[key] = value; }
		}
	}

	/// <summary>
	/// AutoDictionary for a few keys, searched linearly.
	/// </summary>
	public class ShortAutoDictionary<TKey, TValue> : ShortDictionary<TKey, TValue>
	{
		private readonly Func<TKey, TValue> m_create;

		public ShortAutoDictionary(Func<TKey, TValue> create) : base(default(TValue))
		{
			m_create = create ?? throw new ArgumentNullException(nameof(create));
		}

		public override TValue this[TKey key]
		{
			get
			{
				if (!TryGetValue(key, out TValue value))
				{
					value = m_create(key);
					Add(key, value);
				}
				return value;
			}
			set { base[key] = value; }
		}
	}
}
