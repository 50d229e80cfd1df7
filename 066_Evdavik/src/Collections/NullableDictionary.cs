/*
 * A dictionary whose indexer returns DefaultNotFoundElement for missing keys instead of throwing,
 * and never stores that marker value.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Evdavik.Collections
{
	public class NullableDictionary<TKey, TElement> : Dictionary<TKey, TElement>, IReadonlyIndex<TKey, TElement>, IIndex<TKey, TElement>
	{
		public NullableDictionary()
		{
		}
		public NullableDictionary(IDictionary<TKey, TElement> dict)
			: base(dict)
		{ }
		public NullableDictionary(IEqualityComparer<TKey> comparer)
			: base(comparer)
		{ }
		/// <summary>
		/// Add throws ArgumentException on a duplicate key from the sequence.
		/// </summary>
		public NullableDictionary(IEnumerable<TElement> elements, Func<TElement, TKey> keyselector)
		{
			foreach (var element in elements)
				base.Add(keyselector(element), element);
		}
		public NullableDictionary(IEnumerable<KeyValuePair<TKey,TElement>> elements)
		{
			foreach (var element in elements)
				base.Add(element.Key, element.Value);
		}
		public TElement DefaultNotFoundElement { get; set; }
		public bool AllowRemoveByInsertingDefault { get; set; }
		/// <summary>
		/// Hides the base indexer, so only references typed as NullableDictionary get this
		/// behavior; through Dictionary or IDictionary, the throwing base indexer runs.
		/// </summary>
		public new TElement this[TKey key]
		{
			get
			{
				TElement result;
				//[BASICS] base.this[key] throws NotFoundException
				if (!this.TryGetValue(key, out result))
					return DefaultNotFoundElement;
				return result;
			}
			set
			{
				// Example: with the default null and AllowRemoveByInsertingDefault set, assigning
				// null to key "a" removes "a"; without the flag, it throws.
				if (object.Equals(value, DefaultNotFoundElement))
				{
					if (AllowRemoveByInsertingDefault)
						this.Remove(key);
					else
						throw new InvalidOperationException("you should not insert your 'not found' Element, as a real element");
					return;
				}
				base[key] = value;
			}
		}
	}
}
