/*
 * Keeps the rows in the protected list and maps every IRowset edit and enumeration straight onto
 * it; a subclass supplies only CreateObject.
 */
using System.Collections.Generic;

namespace RowSet
{
	/// <summary>
	/// A list of rows that a RowsetFormatter edits; new rows come from CreateObject.
	/// </summary>
	public abstract class RowSetList<T> : IRowset<T>, IEnumerable<T>
	{
		protected List<T> list = new List<T>();

		protected RowSetList() { }

		protected abstract T CreateObject();

		public T this[int index] { get { return list[index]; } set { list[index] = value; } }
		public int Count { get { return list.Count; } }
		/// <summary>
		/// The index may equal Count: with 3 rows, InsertAt(3) appends a fresh CreateObject row as
		/// the fourth.
		/// </summary>
		public void InsertAt(int index) { list.Insert(index, CreateObject()); }
		public void RemoveAt(int index) { list.RemoveAt(index); }
		/// <summary>
		/// Exchanges the two entries in place, so equal indices leave the list unchanged.
		/// </summary>
		public void Swap(int index1, int index2) { T t = list[index1]; list[index1] = list[index2]; list[index2] = t; }

		public void Add(T item) { list.Add(item); }
		public void AddRange(IEnumerable<T> items) { list.AddRange(items); }
		public void Clear() { list.Clear(); }
		public T[] ToArray() { return list.ToArray(); }
		public IEnumerator<T> GetEnumerator() { return list.GetEnumerator(); }
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return list.GetEnumerator(); }
	}
}
