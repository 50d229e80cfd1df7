/*
 * Indexed collection that can insert, remove and swap positions; its indexer is named item.
 */
using System.Runtime.CompilerServices;

namespace RowSet
{
	public interface IRowset<T>
	{
		[IndexerName("item")]
		T this[int index] { get; set; }
		int Count { get; }
		void InsertAt(int index);
		void RemoveAt(int index);
		void Swap(int index1, int index2);
	}
}
