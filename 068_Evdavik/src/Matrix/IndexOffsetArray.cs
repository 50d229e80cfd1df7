/*
 * Forwards to an inner List<T>, subtracting lowerbound on every positional call; count, add,
 * remove by value, clear and enumeration pass straight through. The Create factories return a
 * plain List<T> when lowerbound is 0 and this wrapper otherwise, which is why the constructors
 * refuse 0. The indexer, Insert, RemoveAt and IndexOf are explicit interface members, reached
 * through IList<T>, the type Create returns.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Evdavik.Matrix
{
    /// <summary>
    /// List whose indexes start at a given lower bound instead of zero.
    /// </summary>
    public class IndexOffsetArray<T> : IList<T>
    {
        private readonly IList<T> array;

        public IndexOffsetArray(Int32 lowerbound)
        {
            this.array = new List<T>();
            if (lowerbound == 0)
                throw new InvalidProgramException("you should not use IndexOffsetArray with Offset=0");
            this.lowerbound = lowerbound;
        }

        public IndexOffsetArray(Int32 lowerbound, Int32 count)
        {
            // count only sets capacity; the list starts empty and is filled with Add.
            this.array = new List<T>(count);
            if (lowerbound == 0)
                throw new InvalidProgramException("you should not use IndexOffsetArray with Offset=0");
            this.lowerbound = lowerbound;
        }

        public static IList<T> Create(Int32 lowerbound)
        {
            return lowerbound == 0 ? new List<T>() : (IList<T>) new IndexOffsetArray<T>(lowerbound);
        }

        public static IList<T> Create(Int32 lowerbound, Int32 count)
        {
            return lowerbound == 0 ? new List<T>(count) : (IList<T>) new IndexOffsetArray<T>(lowerbound, count);
        }

        public static IList<T> Create(Int32 lowerbound, Int32 count, Func<T> initializer)
        {
            var result = lowerbound == 0 ? new List<T>(count) : (IList<T>)new IndexOffsetArray<T>(lowerbound, count);
            for (var i = 0; i < count; i++)
                result.Add(initializer());
            return result;
        }

        public static IList<T> Create(Int32 lowerbound, Int32 count, Func<Int32, T> initializer)
        {
            var result = lowerbound == 0 ? new List<T>(count) : (IList<T>)new IndexOffsetArray<T>(lowerbound, count);
            // The initializer receives the logical index: lowerbound 1 and count 3 call it with 1,
            // 2 and 3, stored at slots 0 to 2.
            for (var i = 0; i < count; i++)
                result.Add(initializer(i+lowerbound));
            return result;
        }

        Int32 IList<T>.IndexOf(T item) {
            var i = array.IndexOf(item);
            // A found slot is shifted to its logical index, e.g. slot 3 with lowerbound -2 returns
            // 1; the not-found result passes through unshifted.
            return i >= 0 ? i + lowerbound : i;
        }

        void IList<T>.Insert(Int32 index, T item) {
            array.Insert(index-lowerbound, item);
        }

        void IList<T>.RemoveAt(Int32 index) {
            array.RemoveAt(index - lowerbound);
        }

        T IList<T>.this[Int32 index] {
            // Logical index lowerbound maps to slot 0; e.g. with lowerbound 5, index 7 reads slot
            // 2 and indexes below 5 fall outside the list.
            get { return array[index - lowerbound]; }
            set { array[index - lowerbound] = value; }
        }

        public void Add(T item) {
            array.Add(item);
        }

        public void Clear() {
            array.Clear();
        }

        /// <summary>
        /// Determines whether the specified item is contained.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>
        ///     <c>true</c> if the item is contained; otherwise, <c>false</c>.
        /// </returns>
        public Boolean Contains(T item) {
            return array.Contains(item);
        }

        void ICollection<T>.CopyTo(T[] array, Int32 arrayIndex) {
            // arrayIndex addresses the destination array and is not shifted.
            this.array.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <value>The count.</value>
        public Int32 Count {
            get { return array.Count; }
        }

        Boolean ICollection<T>.IsReadOnly {
            get { return array.IsReadOnly; }
        }

        /// <summary>
        /// Removes the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        public Boolean Remove(T item) {
            return array.Remove(item);
        }

        IEnumerator<T> IEnumerable<T>.GetEnumerator() {
            // Enumerates in storage order, starting from the element at lowerbound.
            return array.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return array.GetEnumerator();
        }

        /// <summary>
        /// Gets the first valid index.
        /// </summary>
        /// <value>The first valid index.</value>
        public Int32 lowerbound { get; private set; }
    }
}
