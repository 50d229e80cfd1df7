/*
 * A growable array list that hands out its backing array and enumerates by index. Add and
 * InsertFirst grow the array by a fixed step (the granularity) when full, copying the live items
 * into a new array; Clear and RemoveRange only move the count or shift items, so the array never
 * shrinks. Sum, SumIf and ForEach loop over the first Count slots directly, and the enumerator
 * reads the same fields, so it sees changes made while iterating.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace norlebex.Immo
{
    public class FastList<T> : IEnumerable<T>
    {
        protected T[] _items;
        protected int _size;
        protected int m_capacity;
        protected int nGranularity;

        public FastList(int initialsize, int Granularity)
        {
            _items = new T[initialsize];
            m_capacity = initialsize;
            nGranularity = Granularity;
        }

        public void Add(T item)
        {
            // Growth is linear: with initialsize 4 and granularity 2, the fifth Add resizes to 6
            // and the seventh to 8.
            if (_size == m_capacity)
            {
                Capacity = m_capacity + nGranularity;
            }
            _items[_size++] = item;
        }

        public void InsertFirst(T item)
        {
            if (_size == m_capacity)
            {
                Capacity = m_capacity + nGranularity;
            }
            // Shifts all live items one slot right before writing index 0, so each insert costs
            // time in proportion to Count.
            if (_size > 0)
            {
                Array.Copy(_items, 0, _items, 1, _size);
            }
            _items[0] = item;
            _size++;
        }

        public void Clear() { _size = 0; }

        public int Count { get { return _size; } }

        /// <summary>
        /// Exposes the backing array itself; its length is the capacity, so only the first Count
        /// entries are items and slots past that may hold old values.
        /// </summary>
        public T[] Data { get { return _items; } }

        public T this[int index]
        {
            get { return _items[index]; }
            set { _items[index] = value; }
        }

        private int Capacity
        {
            get { return m_capacity; }
            set
            {
                // Reallocates only when the value differs, copying just the first _size items into
                // the new array.
                if (value != m_capacity)
                {
                    T[] newItems = new T[value];
                    if (_size > 0)
                    {
                        Array.Copy(_items, 0, newItems, 0, _size);
                    }
                    _items = newItems;
                    m_capacity = value;
                }
            }
        }

        public void ForEach(Action<T> action)
        {
            for (int i = 0; i < _size; ++i)
            {
                action(_items[i]);
            }
        }

        public double Sum(Func<T, double> summand)
        {
            double sum = 0.0;
            for (int i = 0; i < _size; ++i)
            {
                sum += summand(_items[i]);
            }
            return sum;
        }

        public double SumIf(Func<T, bool> where, Func<T,double> summand)
        {
            double sum = 0.0;
            for (int i = 0; i < _size; ++i)
            {
                if (where(_items[i]))
                {
                    sum += summand(_items[i]);
                }
            }
            return sum;
        }

        public void RemoveRange(int index, int count)
        {
            if (count > 0)
            {
                // Example: with Count 5, RemoveRange(1, 2) sets _size to 3 and copies items at 3
                // and 4 into slots 1 and 2.
                _size -= count;
                if (index < _size)
                {
                    Array.Copy(_items, index + count, _items, index, _size - index);
                }
            }
        }

        #region IEnumerable<T> Members

        IEnumerator<T> IEnumerable<T>.GetEnumerator()
        {
            return new Enumerator<T>(this);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return new Enumerator<T>(this);
        }

        private class Enumerator<T1> : IEnumerator<T1>, IEnumerator
        {
            int m_pos;
            FastList<T1> m_list;

            public Enumerator(FastList<T1> list) { m_list = list; m_pos = -1; }

            public T1 Current
            {
                get
                {
                    return m_list._items[m_pos];
                }
            }

            public void Dispose()
            {
            }

            object IEnumerator.Current
            {
                get
                {
                    return m_list._items[m_pos];
                }
            }

            public bool MoveNext()
            {
                // Starts at -1 so the first MoveNext lands on index 0; it compares against the
                // list's live _size on each call.
                return ++m_pos < m_list._size;
            }

            public void Reset()
            {
                m_pos = -1;
            }
        }

        #endregion
    }
}
