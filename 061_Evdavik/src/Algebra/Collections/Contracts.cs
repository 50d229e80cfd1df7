/*
 * Declares two-way indexes between keys and elements (read-only and writable) and a dictionary
 * read by name, by registered ID or by StringID. It also holds CommonElementCollection, an array
 * of fixed capacity with a parallel flag array that records which slots hold an element. Both
 * arrays always have the same length. Writing through the indexer marks a slot present, while
 * RemoveAt and Clear unmark it and reset its value to default. The collection never grows in
 * place: a larger one is built by the copying constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Algebra.Collections
{
    public interface IBidirectionalReadonlyIndex<TKey, TElement>
    {
        TKey this[TElement key] { get; }
        TElement this[TKey key] { get; }
        bool ContainsKey(TKey key, out TElement element);
        bool ContainsElement(TElement element, out TKey key);
        IEnumerable<TKey> Keys { get; }
        IEnumerable<TElement> Elements { get; }
    }

    public interface IBidirectionalIndex<TKey, TElement> : IBidirectionalReadonlyIndex<TKey, TElement>
    {
        void Add(TKey key, TElement element);
        void Clear();
    }

    /// <summary>Dictionary addressed by name, by registered ID or by StringID.</summary>
    public interface IReadOnlyHybridDictionary<TElement, T>
    {
        TElement this[IDType<T> key] { get; }
        TElement this[StringID<T> key] { get; }
        TElement this[string key] { get; }
        int Count { get; }
        IEnumerable<string> Keys { get; }
        IEnumerable<TElement> Values { get; }
        bool ContainsKey(string key);
        bool ContainsKey(StringID<T> key);
        bool TryGetValue(string key, out TElement value);
        IEnumerable<KeyValuePair<string, TElement>> AsEnumerable();
        IEnumerable<KeyValuePair<StringID<T>, TElement>> AsPositionEnumerable();
    }

    /// <summary>
    /// Array of elements by index that tracks which slots hold an element.
    /// </summary>
    public class CommonElementCollection<TElement>
    {
        TElement[] m_items;
        bool[] m_present;

        public CommonElementCollection(int capacity)
        {
            m_items = new TElement[capacity];
            m_present = new bool[capacity];
        }

        /// <summary>Copy of <paramref name="source"/> with a larger capacity.</summary>
        public CommonElementCollection(CommonElementCollection<TElement> source, int capacity) : this(Math.Max(capacity, source.Capacity))
        {
            // The Math.Max in the constructor call makes the new arrays at least as long as the
            // source's, so copying source.Capacity entries always fits. For example, a source of
            // capacity 8 with 4 requested gives capacity 8 and copies all 8 slots.
            Array.Copy(source.m_items, m_items, source.Capacity);
            Array.Copy(source.m_present, m_present, source.Capacity);
        }

        public int Capacity => m_items.Length;

        public TElement this[int index]
        {
            get => m_items[index];
            set
            {
                // Presence is tracked apart from the value, so storing default(TElement), e.g.
                // null, still counts as an element.
                m_items[index] = value;
                m_present[index] = true;
            }
        }

        /// <summary>
        /// Out-of-range indexes give false here, whereas the indexer and RemoveAt throw
        /// IndexOutOfRangeException for them.
        /// </summary>
        public bool ContainsElement(int index) => index >= 0 && index < m_present.Length && m_present[index];

        public void RemoveAt(int index)
        {
            m_items[index] = default(TElement);
            m_present[index] = false;
        }

        public void Clear()
        {
            Array.Clear(m_items, 0, m_items.Length);
            Array.Clear(m_present, 0, m_present.Length);
        }

        /// <summary>
        /// Indexes, Count and Values scan every slot on each use, so their cost grows with Capacity
        /// and not with Count.
        /// </summary>
        public IEnumerable<int> Indexes => Enumerable.Range(0, m_items.Length).Where(i => m_present[i]);
        public int Count => m_present.Count(x => x);
        public IEnumerable<TElement> Values => Indexes.Select(i => m_items[i]);
    }
}
