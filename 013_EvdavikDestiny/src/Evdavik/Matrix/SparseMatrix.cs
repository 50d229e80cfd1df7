/*
 * Stores a symmetric matrix of doubles keyed by pairs of string ids, keeping only entries that
 * differ from a default value, so (a,b) and (b,a) read the same number in any letter case. Wert is
 * the normalized key and XML element, and WertComparer gives the dictionary its case-insensitive
 * equality. korrelationen exposes the entries as an array for XmlSerializer. IndexOffsetArray is a
 * list whose indexer, IndexOf, Insert and RemoveAt shift indexes by a nonzero lower bound.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Matrix;
using Xml= System.Xml.Serialization;

namespace Evdavik.Matrix
{
	/// <summary>
	/// Index i maps to position i - lowerbound of the inner list, so with lowerbound 1 index 1 is
	/// the first item. Add, Contains, Remove, Count and enumeration ignore the offset.
	/// </summary>
	public class IndexOffsetArray<T> : IList<T>
	{
		IList<T> array;
		public int lowerbound { get; }

		public IndexOffsetArray(int lowerbound)
		{
			this.array = new List<T>();
			if (lowerbound == 0)
				throw new System.InvalidProgramException("you should not use IndexOffsetArray with Offset=0");
			this.lowerbound = lowerbound;
		}

		public IndexOffsetArray(int lowerbound, int count)
		{
			this.array = new List<T>(count);
			if (lowerbound == 0)
				throw new System.InvalidProgramException("you should not use IndexOffsetArray with Offset=0");
			this.lowerbound = lowerbound;
		}

		/// <summary>
		/// Callers that may pass 0 should use Create, which returns a plain List in that case
		/// instead of throwing.
		/// </summary>
		public static IList<T> Create(int lowerbound) 
		{
			if (lowerbound == 0)
				return new List<T>();
			else
				return new IndexOffsetArray<T>(lowerbound);
		}

		public static IList<T> Create(int lowerbound,int count) 
		{
			if (lowerbound == 0)
				return new List<T>(count);
			else
				return new IndexOffsetArray<T>(lowerbound,count);
		}

		public static IList<T> Create(int lowerbound,int count,Func<T> initializer) 
		{
			IList<T> rv;
			rv = (lowerbound == 0 
				? (IList<T>) new List<T>(count) 
				: (IList<T>) new IndexOffsetArray<T>(lowerbound,count));
			for (int i = 0; i < count; i++)
				rv.Add(initializer());
			return rv;
		}

		public static IList<T> Create(int lowerbound,int count,Func<int,T> initializer) 
		{
			IList<T> rv;
			rv = (lowerbound == 0 
				? (IList<T>) new List<T>(count) 
				: (IList<T>) new IndexOffsetArray<T>(lowerbound,count));
			// The initializer receives the external index, so for lowerbound 1 and count 3 it is
			// called with 1, 2 and 3.
			for (int i = 0; i < count; i++)
				rv.Add(initializer(i+lowerbound));
			return rv;
		}

		#region IList<T> Members
		IEnumerator<T> IEnumerable<T>.GetEnumerator()
		{
			return this.array.GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.array.GetEnumerator();
		}

		int System.Collections.Generic.IList<T>.IndexOf(T item)
		{
			// A found position is shifted by lowerbound; -1 for a missing item is returned
			// unshifted.
			int i = this.array.IndexOf(item);
			if (i >= 0)
				return i + this.lowerbound;
			return i;
		}

		void System.Collections.Generic.IList<T>.Insert(int index, T item)
		{
			this.array.Insert(index - this.lowerbound,item);
		}

		void System.Collections.Generic.IList<T>.RemoveAt(int index)
		{
			this.array.RemoveAt(index - this.lowerbound);
		}

		T System.Collections.Generic.IList<T>.this[int index]
		{
			get { return this.array[index - this.lowerbound];}
			set { this.array[index - this.lowerbound] = value; }
		}

		#endregion

		#region ICollection<T> Members

		public void Add(T item)
		{
			this.array.Add(item);
		}

		public void Clear()
		{
			this.array.Clear();
		}

		public bool Contains(T item)
		{
			return this.array.Contains(item);
		}

		void System.Collections.Generic.ICollection<T>.CopyTo(T[] array, int arrayIndex)
		{
			this.array.CopyTo(array, arrayIndex);
		}

		public int Count
		{
			get { return this.array.Count;}
		}

		bool System.Collections.Generic.ICollection<T>.IsReadOnly
		{
			get { return this.array.IsReadOnly; }
		}

		public bool Remove(T item)
		{
			return this.array.Remove(item);
		}

		#endregion
	}

	public class SparseMatrix
	{
		[System.Diagnostics.DebuggerDisplay("[{col1}-{col2}]={__content__}")]
		public struct Wert
		{
			[Xml.XmlAttribute("id1")]
			public string col1;
			[Xml.XmlAttribute("id2")]
			public string col2;
			[Xml.XmlAttribute("value")]
			public double __content__;

			/// <summary>
			/// Ids are stored in case-insensitive ordinal order so that (a,b) and (b,a) give the same key.
			/// </summary>
			public Wert(string id1, string id2)
				: this()
			{
				// For example ("b","A") is stored as col1 "A", col2 "b", because the
				// case-insensitive comparison puts A first.
				int v = string.Compare(id1, id2, StringComparison.OrdinalIgnoreCase);

				if (v <= 0)
				{
					this.col1 = id1;
					this.col2 = id2;
				}
				else
				{
					this.col1 = id2;
					this.col2 = id1;
				}
			}
		}

		public class WertComparer : IEqualityComparer<Wert>, IComparer<Wert>
		{
			#region IComparer Member

			/// <summary>
			/// Compares col1 first, then col2, both ignoring case; keys built through the Wert
			/// constructor are already ordered, so swapped pairs compare equal.
			/// </summary>
			public int Compare(Wert rf1, Wert rf2)
			{
				int rv;

				rv = string.Compare(rf1.col1, rf2.col1,
									StringComparison.OrdinalIgnoreCase);
				if (rv == 0)
					rv = string.Compare(rf1.col2, rf2.col2,
										StringComparison.OrdinalIgnoreCase);

				return rv;
			}

			#endregion

			#region IEqualityComparer<Wert> Member

			int IEqualityComparer<Wert>.GetHashCode(Wert rf)
			{
				// The hash ignores case as the case-insensitive Equals does, whatever the culture.
				return StringComparer.OrdinalIgnoreCase.GetHashCode(rf.col1 + rf.col2);
			}

			bool IEqualityComparer<Wert>.Equals(Wert x, Wert y)
			{
				return Compare(x, y) == 0;
			}

			#endregion
		}

		double defaultValue;
		public double DefaultValue
		{
			get
			{
				return this.defaultValue;
			}

			set
			{
				// Stored entries equal to the new default are removed, since the indexer never
				// keeps an entry equal to the default. The list is materialized first because the
				// dictionary cannot change while it is enumerated.
				foreach (var item in (from values in this.m_werte
									  where values.Value == value
									  select values).ToList())
					this.m_werte.Remove(item.Key);

				this.defaultValue = value;
			}
		}

		/// <summary>
		/// Matrix[id1,id2]
		/// </summary>
		[Xml.XmlIgnore]
		public double this[string id1, string id2]
		{
			get
			{
				Wert wert;
				double rv;

				wert = new Wert(id1, id2);

				if (this.m_werte.TryGetValue(wert, out rv))
					return rv;
				return this.DefaultValue;
			}

			set
			{
				Wert wert;

				wert = new Wert(id1, id2);
				if (id1 == null || id2 == null)
					throw new InvalidOperationException("SparseMatrix-Item id1 or id2 empty");

				// Setting the default value or NaN removes the entry instead of storing it, so a
				// later read returns DefaultValue.
				if (value == this.DefaultValue || double.IsNaN(value))
				{
					if (this.m_werte.ContainsKey(wert))
					{
						this.m_werte.Remove(wert);
						return;
					}
					else
						return;
				}
				else {
					this.m_werte[wert] = value;
					return;
				}
			}
		}

		public bool HasElement(string id1, string id2)
		{
			Wert wert;

			wert = new Wert(id1, id2);

			return this.m_werte.ContainsKey(wert);
		}

		/// <summary>
		/// accessor for XmlSerializer
		/// </summary>
		[Xml.XmlElement]
		public Wert[] korrelationen
		{
			get
			{
				// Each entry is copied into a new Wert whose __content__ carries the value.
				return (from KeyValuePair<Wert, double> de in this.m_werte
						select new Wert(de.Key.col1, de.Key.col2)
						{
							__content__ = de.Value,
						}).ToArray();
			}
			set
			{
				// Assignment replaces all entries. Items with a null id are skipped, and the rest
				// go through the indexer, so values equal to the current DefaultValue or NaN are
				// not kept.
				this.m_werte.Clear();
				if (value != null)
				{
					foreach (var item in value)
					{
						if (item.col1 != null && item.col2 != null)
							this[item.col1, item.col2] = item.__content__;
					}
				}
			}
		}

		public void Clear()
		{
			this.m_werte.Clear();
		}

		protected readonly Dictionary<Wert, double> m_werte = new Dictionary<Wert, double>(new WertComparer());

		public IEnumerable<string> UsedColumns
		{
			get
			{
				// Both ids of every key are yielded, so an id used in several pairs appears
				// several times.
				foreach (var item in this.m_werte.Keys)
				{
					yield return item.col1;
					yield return item.col2;
				}
			}
		}

		public IEnumerable<string> UsedColumns1
		{
			get
			{
				foreach (var item in this.m_werte.Keys)
					yield return item.col1;
			}
		}

		public IEnumerable<string> UsedColumns2
		{
			get
			{
				foreach (var item in this.m_werte.Keys)
					yield return item.col2;
			}
		}
	}
}
